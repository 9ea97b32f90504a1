/*
 * Turns a batch of fleet service orders from one integration origin into billing entries, purchase
 * orders, downloaded invoice attachments and a reading record that counts what was processed and
 * lists numbered problems. integraOrigem drives the flow: it stores the incoming orders and walks
 * each qualifying order's quotes through a chain of checks. It then turns the origin's maintenance
 * fees into more billing entries, saves everything in one submit and, if asked, e-mails suppliers.
 * The lazy properties read system parameters and stock items once per service instance and feed
 * the purchase orders and attachments, while the helper methods build the reading, its problem
 * entries, net values and attachment files.
 */
using Constants;
using DataAccess;
using Domain;
using Domain.Administracao;
using Domain.Compras;
using Domain.ContabilidadeGerencial;
using Domain.Financeiro;
using Domain.interfaces;
using Domain.interfaces.Daos;
using Domain.Servicos;
using Domain.Vendas;
using Domain.Estoques;
using Domain.service;
using Constants.Constants;
using System.Linq;
using System.Net;
using System;
using System.Collections.Generic;
using Domain.Frotas;
using DataTransfer.DTO;
using Constants.VO;
using System.IO;
using Infra.TypeExtension;
using Infra;

namespace BusinessObjects.service
{
    public class BasicIntegracaoFrotasService : BasicService
    {
        /// <summary>
        /// Company id read from a system parameter on first use. A stored value of 0 is not cached,
        /// so the parameter is read again on every access and 0 is returned without error.
        /// </summary>
        int idEmpresa;
        protected int IdEmpresa
        {
            get
            {
                if (idEmpresa == 0)
                {
                    idEmpresa = repositorio.ParametrosDeSistema.ValorDeParametroAsInt("DORNEVO_ID_EMPRESA");
                }
                return idEmpresa;
            }
        }

        PrazosDePagamentoService prazosDePagamentoService;
        /// <summary>
        /// Created on first access with the base repository and then reused; integraOrigem uses it
        /// to get payment terms either from a net value or from a payment-method text.
        /// </summary>
        protected PrazosDePagamentoService PrazosDePagamentoService
        {

            get
            {
                if (prazosDePagamentoService != null)
                {
                    return prazosDePagamentoService;
                }
                prazosDePagamentoService = new PrazosDePagamentoService(Repositorio);
                return prazosDePagamentoService;
            }

        }

        ItemDeEstoqueBO itemDeEstoquePecas;
        /// <summary>
        /// Stock item for the parts lines of each purchase order, loaded once from its parameter. A
        /// parameter of 0, or an id with no stored item, throws; since it is read while a purchase
        /// order is built inside integraOrigem, that exception ends the whole integration call.
        /// </summary>
        protected ItemDeEstoqueBO ItemDeEstoquePecas
        {
            get
            {
                if (itemDeEstoquePecas != null) return itemDeEstoquePecas;

                var id = repositorio.ParametrosDeSistema.ValorDeParametroAsInt("DORNEVO_ID_ITEM_DE_ESTOQUE_PECAS");
                
                if (id == 0) throw new Exception("Item de estoque para peças não parametrizado!");
                itemDeEstoquePecas = repositorio.ItensDeEstoque.Consulta(id);

                if (itemDeEstoquePecas == null) throw new Exception("Item de estoque para peças não cadastrado!");
                return itemDeEstoquePecas;
            }
        }

        ItemDeEstoqueBO itemDeEstoqueServicos;
        /// <summary>
        /// Same contract as ItemDeEstoquePecas, for the services lines of the purchase orders.
        /// </summary>
        protected ItemDeEstoqueBO ItemDeEstoqueServicos
        {
            get
            {
                if (itemDeEstoqueServicos != null) return itemDeEstoqueServicos;

                var id = repositorio.ParametrosDeSistema.ValorDeParametroAsInt("DORNEVO_ID_ITEM_DE_ESTOQUE_SERVICOS");

                if (id == 0) throw new Exception("Item de estoque para serviços não parametrizado!");
                itemDeEstoqueServicos = repositorio.ItensDeEstoque.Consulta(id);

                if (itemDeEstoqueServicos == null) throw new Exception("Item de estoque para serviços não cadastrado!");

                return itemDeEstoqueServicos;
            }
        }

        int idPastaAnexos;
        /// <summary>
        /// Folder for downloaded attachments. It is read only inside the try block of criaArquivo,
        /// so a missing parameter makes each attachment come back null and be skipped instead of
        /// stopping the integration.
        /// </summary>
        private int IdPastaAnexos
        {
            get
            {
                if(idPastaAnexos > 0) return idPastaAnexos;

                idPastaAnexos = repositorio.ParametrosDeSistema.ValorDeParametroAsInt("ID_PASTA_ANEXOS");

                if (idPastaAnexos == 0) throw new Exception("Pasta de anexos não definida!");

                return idPastaAnexos;
            }
        }

        int idUsuarioAnonimo;
        /// <summary>
        /// Owner recorded on each attachment. Inside criaArquivo its exception is swallowed as with
        /// IdPastaAnexos; other callers of this public property receive it.
        /// </summary>
        public int IdUsuarioAnonimo
        {
            get
            {
                if (idUsuarioAnonimo > 0) return idUsuarioAnonimo;

                idUsuarioAnonimo = repositorio.ParametrosDeSistema.ValorDeParametroAsInt("ID_USUARIO_ANONIMO");

                if (idUsuarioAnonimo == 0) throw new Exception("Cadastro do usuário não encontrado!");

                return idUsuarioAnonimo;
            }
        }

        public static bool EmExecucao = false;

        /// <summary>
        /// Processes one origin's orders, saves the reading and returns it. Each problem found adds
        /// a numbered entry to the reading and skips only the current quote or fee, never the whole
        /// batch.
        /// </summary>
        protected LeituraFrotasBO integraOrigem(OrigemDeIntegracaoBO origem, List<OrdemDeServicoFrotasBO> ordensDeServicos)
        {
            List<FaturavelBO> faturaveis = new List<FaturavelBO>();
            List<OrdemDeCompraBO> ordensDeCompra = new List<OrdemDeCompraBO>();
            
            var leitura = criaLeitura(origem.Cliente);
            // Shared by the quote loop and the fee loop, so problems are numbered 1, 2, 3 and so
            // on, in the order they are met across the whole call.
            int numeroExcecoes = 0;

            // Every received order is stored and submitted first, whatever its status, before
            // anything is built from it.
            if (ordensDeServicos.Any())
            {
                repositorio.OrdensDeServicosFrotas.IncluiOrdens(ordensDeServicos);
                repositorio.SubmitChanges();
            }

            foreach (var os in ordensDeServicos)
            {
                    //Considera apenas as ordens faturadas ou enviadas para financeiro.
                    if (os.SituacaoOS != "Faturada" && os.SituacaoOS != "Enviado para Financeiro") continue; 
                
                    // Counts only orders with the two accepted statuses. The quote counter below
                    // counts every quote of those orders, including quotes later rejected.
                    leitura.NumeroDeOrdensDeServico++;
                    // Each order gets at most one billing entry and one rebate billing entry,
                    // however many quotes it has; both stay null until the first quote that passes
                    // every check.
                    FaturavelBO faturavel = null, faturavelDeRebate = null;
                    
                    //lançamento do faturável
                    foreach (var orcamento in os.Orcamentos)
                    {
                        leitura.NumeroDeOrcamentos++;

                        // Checks run in this order, and each failure records a problem and moves
                        // on to the next quote: supplier found by CNPJ, rebate posting form set,
                        // some rebate percentage when rebates apply, payment terms found, and
                        // committing agency found by CNPJ.
                        var fornecedor = repositorio.ClientesFornecedores.ConsultaPeloCnpj(orcamento.CnpjDoFornecedor);

                        if (fornecedor == null)
                        {
                            numeroExcecoes++;

                            var descricao = $"Cnpj do fornecedor {orcamento.CnpjDoFornecedor.FormataCnpjCpf()} não encontrado";
                            var excecao = criaExcecao(numeroExcecoes, "Orçamento", orcamento.Id, orcamento.NumeroDaOS, orcamento.NumeroDoOrcamento, descricao);
                            leitura.AdicionaExcecao(excecao);

                            continue;
                        }

                        // Gives the supplier the service's repository only when it has none.
                        fornecedor.Repositorio = fornecedor.Repositorio ?? repositorio;

                        orcamento.IdFornecedor = fornecedor.Id;

                        if(string.IsNullOrEmpty(fornecedor.FormaDeLancamentoDosRebates))
                        {
                            numeroExcecoes++;

                            var descricao = $"Forma de lançamento do rebate não informada para o fornecedor {fornecedor.Cnpj.FormataCnpjCpf()}";
                            var excecao = criaExcecao(numeroExcecoes, "Orçamento", orcamento.Id, orcamento.NumeroDaOS, orcamento.NumeroDoOrcamento, descricao);
                            leitura.AdicionaExcecao(excecao);

                            continue;
                        }

                        // Rejects only when rebates apply and all four percentages, two on the
                        // order and two on the supplier, are zero; one non-zero percentage is
                        // enough to go on.
                        if(fornecedor.FormaDeLancamentoDosRebates != FormasDeLancamentoDeRebates.NaoSeAplica
                            && os.PercentagemDeRebatePecas == 0m && os.PercentagemDeRebateServicos == 0m
                            && fornecedor.PercentagemDeRebateMateriais == 0m && fornecedor.PercentagemDeRebateServicos == 0m)
                        {
                            numeroExcecoes++;

                            var descricao = $"Percentagem de rebate sobre materiais e/ou serviços não definida para o fornecedor {fornecedor.CnpjCpf.FormataCnpjCpf()}";
                            var excecao = criaExcecao(numeroExcecoes, "Orçamento", orcamento.Id, orcamento.NumeroDaOS, orcamento.NumeroDoOrcamento, descricao);
                            leitura.AdicionaExcecao(excecao);

                            continue;
                        }

                        // Uses the supplier's percentages, not the order's. Example: parts 1000.00
                        // at 10% and services 500.00 at 5% give 1000 + 500 - 100.00 - 25.00 =
                        // 1375.00.
                        var valorLiquido = calculaValorLiquidoDeOrdemDeServico(orcamento.ValorDasPecas, orcamento.ValorDosServicos, fornecedor.PercentagemDeRebateMateriais, fornecedor.PercentagemDeRebateServicos);
                        
                        // An empty payment method or "Padrão" picks the terms from the net value;
                        // any other text is looked up as given. A null result means no range
                        // matched.
                        var prazosDePagamento = string.IsNullOrEmpty(os.FormaDePagamento) || os.FormaDePagamento == "Padrão" ? PrazosDePagamentoService.CalculaPrazos(valorLiquido) : PrazosDePagamentoService.CalculaPrazos(os.FormaDePagamento);

                        if(prazosDePagamento == null)
                        {
                            numeroExcecoes++;

                            var descricao = $"Não foi possível enquadrar a OS {os.NumeroDaOS} em nenhuma faixa de prazo de pagamento";
                            var excecao = criaExcecao(numeroExcecoes, "Orçamento", orcamento.Id, orcamento.NumeroDaOS, orcamento.NumeroDoOrcamento, descricao);
                            leitura.AdicionaExcecao(excecao);

                            continue;
                        }

                        // The agency is looked up once per quote, so an order with three quotes
                        // and an unknown agency records three problems, all pointing at the order
                        // rather than at a quote.
                        var orgaoDoEmpenho = repositorio.ClientesFornecedores.ConsultaPeloCnpj(os.CnpjDoOrgaoDoEmpenho);

                        if(orgaoDoEmpenho == null)
                        {
                            numeroExcecoes++;

                            var descricao = $"Cnpj do órgão do empenho {os.CnpjDoOrgaoDoEmpenho.FormataCnpjCpf()} não encontrado";
                            var excecao = criaExcecao(numeroExcecoes, "Ordem de serviço", os.Id, os.NumeroDaOS, null, descricao);
                            leitura.AdicionaExcecao(excecao);

                            continue;
                        }

                        orgaoDoEmpenho.Repositorio = orgaoDoEmpenho.Repositorio ?? repositorio;
                        
                        // Orders sent to finance still get purchase orders but no billing entry;
                        // only "Faturada" orders are billed.
                        if(os.SituacaoOS == "Faturada" && faturavel == null)
                        {
                            faturavel = os.CriaFaturavel(origem);
                            faturaveis.Add(faturavel);
                        }

                        // One purchase order for each accepted quote, carrying the parts and
                        // services stock items and the payment terms found above.
                        var ordem = os.CriaOrdemDeCompra(origem, orcamento, IdEmpresa, ItemDeEstoquePecas, ItemDeEstoqueServicos, prazosDePagamento);
                        ordensDeCompra.Add(ordem);

                        // Only suppliers whose rebates are posted through billing produce the
                        // rebate entry, and only the first such quote of the order creates it.
                        if(fornecedor.FormaDeLancamentoDosRebates == FormasDeLancamentoDeRebates.Faturamento && faturavelDeRebate == null)
                        {
                            faturavelDeRebate = os.CriaFaturavelDeRebate(origem, IdEmpresa);
                            faturaveis.Add(faturavelDeRebate);
                        }

                        if (!string.IsNullOrWhiteSpace(orcamento.UrlNotaFiscalPecas))
                        {
                            // Invoice links arrive as a comma-separated list; blank entries and
                            // the literal texts null or undefined are skipped.
                            var urls = orcamento.UrlNotaFiscalPecas.Split(',');
                            
                            foreach(var u in urls)
                            {
                                var url = u.Trim();

                                if (string.IsNullOrWhiteSpace(url) || url.Equals("null", StringComparison.OrdinalIgnoreCase) || url.Equals("undefined", StringComparison.OrdinalIgnoreCase)) continue;

                                var extensao = Path.GetExtension(url);
                                // Only a .pdf extension, in any letter case, is typed as PDF;
                                // every other extension, or none, is typed as XML.
                                var tipoDeAnexo = extensao.ToUpper() == ".PDF" ? TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDePecasPdf : TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDePecasXml;
                                var arquivo = criaArquivo(os, url, tipoDeAnexo);

                                // A null file means the link was rejected or the download failed;
                                // nothing is saved and no problem is recorded.
                                if (arquivo != null) repositorio.Arquivos.Salva(arquivo);
                            }
                        }

                        if (!string.IsNullOrWhiteSpace(orcamento.UrlNotaFiscalServicos))
                        {
                            var urls = orcamento.UrlNotaFiscalServicos.Split(',');

                            foreach(var u in urls)
                            {
                                var url = u.Trim();

                                if (string.IsNullOrWhiteSpace(url) || url.Equals("null", StringComparison.OrdinalIgnoreCase) || url.Equals("undefined", StringComparison.OrdinalIgnoreCase)) continue;

                                var extensao = Path.GetExtension(url);
                                var tipoDeAnexo = extensao.ToUpper() == ".PDF" ? TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDeServicosPdf : TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDeServicosXml;
                                var arquivo = criaArquivo(os, url, tipoDeAnexo);

                                if (arquivo != null) repositorio.Arquivos.Salva(arquivo);
                            }
                        }
                    }
            }

            // The origin's maintenance fees are stored and submitted before being turned into
            // billing entries, whether or not any order was accepted.
            var taxasDeManutencao =  repositorio.TaxasDeAdministracaoFrotas.ListaTaxas(origem);
            repositorio.Associa(taxasDeManutencao);
            repositorio.TaxasDeAdministracaoFrotas.IncluiTaxas(taxasDeManutencao);
            repositorio.SubmitChanges();

            foreach(var taxaDeManutencao in taxasDeManutencao)
            {
                leitura.NumeroDeTaxasDeManutencao++;

                var orgaoDoEmpenho = repositorio.ClientesFornecedores.ConsultaPeloCnpj(taxaDeManutencao.CnpjDoOrgaoDoEmpenho);
                
                // A fee with an unknown agency CNPJ records a problem with no order or quote
                // number and produces no billing entry.
                if(orgaoDoEmpenho == null)
                {
                    numeroExcecoes++;

                    var descricao = $"Cnpj do órgão do empenho {taxaDeManutencao.CnpjDoOrgaoDoEmpenho.FormataCnpjCpf()} não encontrado";
                    var excecao = criaExcecao(numeroExcecoes, "Taxa Adm.", taxaDeManutencao.Id, null, null, descricao);
                    leitura.AdicionaExcecao(excecao);

                    continue;
                }

                orgaoDoEmpenho.Repositorio = orgaoDoEmpenho.Repositorio ?? repositorio;

                var faturavel = taxaDeManutencao.CriaFaturavel(origem, orgaoDoEmpenho.Id);
                faturaveis.Add(faturavel);
            }

            // Billing entries, purchase orders and the reading with its counters and problems are
            // written together in one submit.
            repositorio.Faturaveis.Salva(faturaveis);
            repositorio.OrdensDeCompras.Salva(ordensDeCompra);
            repositorio.LeiturasFrotas.Inclui(leitura);
            repositorio.SubmitChanges();

            if (!origem.IsNotificarFornecedores) return leitura;

            // Ids of every received order, including those skipped for their status or for
            // problems, are handed to the notification service.
            var idOrdens = ordensDeServicos.Select(o => o.Id).ToList();
            
            // An empty batch sends nothing and records no transactions.
            if (!idOrdens.Any()) return leitura;

            var notificacaoService = new NotificacaoDeOrdemDeServicoFrotasService(repositorio);
            var notificacoesDTO =  notificacaoService.GeraNotificacoes(idOrdens);
            notificacaoService.EnviaNotificacoes(notificacoesDTO);

            var transacoes = new List<TransacaoRealizadaBO>();
            var transacaoFactory = new TransacaoRealizadaFactory();

            foreach (var notificacaoDTO in notificacoesDTO)
            {
                // One audit transaction per notification, holding the order id and the e-mail
                // address it was sent to.
                var transacao = transacaoFactory.CriaTransacao("SISTEMA", "ORDENS DE SERVIÇO FROTAS", "NOTIFICAÇÃO POR E-MAIL", notificacaoDTO.IdOrdemDeServico, notificacaoDTO.Email);
                transacao.Repositorio = repositorio;
                transacoes.Add(transacao);
            }

            repositorio.TransacoesRealizadas.SalvaTransacoes(transacoes);

            return leitura;
        }


        /// <summary>
        /// Net value after per-line discounts, each discount rounded to two decimals before it is
        /// subtracted. Example: services 10.05 at 5% give 0.5025, rounded to 0.50, so the services
        /// part nets 9.55.
        /// </summary>
        protected decimal calculaValorLiquidoDeOrdemDeServico(decimal valorPecas, decimal valorServicos, decimal percentagemDeDescontoPecas, decimal percentagemDeDescontoServicos)
        {
            decimal descontoDasPecas = decimal.Round(valorPecas * (percentagemDeDescontoPecas / 100), 2);
            decimal descontoDosServicos = decimal.Round(valorServicos * (percentagemDeDescontoServicos / 100), 2);

            return valorPecas + valorServicos - descontoDasPecas - descontoDosServicos;
        }

        /// <summary>
        /// Starts a reading stamped with the current local time and the client's id and shares the
        /// client's repository; integraOrigem fills in the counters and problems.
        /// </summary>
        protected LeituraFrotasBO criaLeitura(ClienteFornecedorBO cliente)
        {
            LeituraFrotasBO leitura = new LeituraFrotasBO
            {
                DataEHora = System.DateTime.Now,
                IdCliente = cliente.Id,
            };
            
            leitura.Repositorio = cliente.Repositorio;

            return leitura;
        }

        /// <summary>
        /// Builds one problem entry. Callers pass null for both numbers on fee problems and null
        /// for the quote number on order-level problems.
        /// </summary>
        protected LeituraFrotasBO.Excecao criaExcecao(int numero, string objeto, int idObjeto, int? numeroDaOS, int? numeroDoOrcamento, string descricao)
        {
            var excecao = new LeituraFrotasBO.Excecao
            {
                Descricao = descricao,
                Numero = numero,
                Objeto = objeto,
                IdObjeto = idObjeto,
                NumeroDaOS = numeroDaOS,
                NumeroDoOrcamento = numeroDoOrcamento
            };

            return excecao;
        }

        /// <summary>
        /// Downloads one attachment and wraps it as a file linked to the order, or returns null.
        /// </summary>
        protected ArquivoBO criaArquivo(OrdemDeServicoFrotasBO ordem, string url, TipoDeAnexoDeOrdemDeServicoJMKVO tipoDeAnexo)
        {
            try
            {
                // Only absolute http or https addresses are downloaded; anything else, such as a
                // relative path or a file address, returns null without a request.
                if (!Uri.TryCreate(url, UriKind.Absolute, out var endereco)
                    || (endereco.Scheme != Uri.UriSchemeHttp && endereco.Scheme != Uri.UriSchemeHttps))
                {
                    return null;
                }

                byte[] dados;
                // The whole file is read into memory in one blocking request.
                using (WebClient webClient = new WebClient())
                    dados = webClient.DownloadData(endereco);

                // The name joins the client name, the order number and the attachment type
                // description, as in "<client> - OS 123 - <type>".
                var arquivo = new ArquivoBO
                {
                    ArquivadoEm = System.DateTime.Now,
                    Dados = dados,
                    Extensao = Path.GetExtension(url),
                    IdOrigem = ordem.Id,
                    IdPasta = IdPastaAnexos,
                    IdTipoDeDocumento = tipoDeAnexo.IdTipoDeDocumento,
                    IdUsuario = IdUsuarioAnonimo,
                    Nome = $"{ordem.Cliente.Nome} - OS {ordem.NumeroDaOS} - {tipoDeAnexo.Descricao}",
                    Origem = "Ordem de Serviço DORNEVO",

                };
                arquivo.Repositorio = repositorio;
                // Size in whole kilobytes by integer division: 1500 bytes give 1, and files under
                // 1024 bytes give 0.
                arquivo.Tamanho = dados.Length/1024;

                return arquivo;
            }
            catch
            {
                // Any failure, including download errors and the parameter exceptions of
                // IdPastaAnexos and IdUsuarioAnonimo, yields null.
                return null;
            }
        }
    }
}

/*
 * Reprocesses stored fleet integration exceptions chosen by id. Each exception is routed by its
 * Objeto text to one of three loops, for service orders, budgets and administration fees, which
 * retry building purchase orders and billables with the origin of the exception's client.
 * Exceptions that go through are collected as resolved, and those that fail again are collected as
 * open, often retargeted with a new description and object. Only after all loops are the
 * billables, purchase orders, exception changes and budget supplier ids handed to the
 * repositories, followed by one SubmitChanges.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Constants;
using Constants.VO;
using DataAccess.Context;
using DataAccess.Repository;
using DataTransfer.DTO;
using Domain.Administracao;
using Domain.Compras;
using Domain.Financeiro;
using DataTransfer.Proxy;
using Domain.Frotas;
using Domain.interfaces;
using Domain.Vendas;
using Infra.TypeExtension;

namespace BusinessObjects.service
{
    public class IntegracaoDeExcecoesFrotasService : BasicIntegracaoFrotasService
    {
        public IntegracaoDeExcecoesFrotasService(IRepositorio repositorio)
        {
            this.repositorio = repositorio;
        }

        public void ExecutaReintegracao(IEnumerable<int> idsExcecoes)
        {
            // Keyed by IdCliente, so ToDictionary throws if two origins share a client id.
            // Exceptions whose client has no origin are skipped and left as stored.
            var origens = repositorio.OrigensDeIntegracao.ListaOrigens().ToDictionary(e => e.IdCliente);
            repositorio.Associa(origens.Values);

            var faturaveis = new List<FaturavelBO>();
            var ordensDeCompra = new List<OrdemDeCompraBO>();
            var excecoesEmAberto = new List<ExcecaoFrotasProxy>();
            var excecoesResolvidas = new List<ExcecaoFrotasProxy>();
            var orcamentosAtualizados = new List<OrdemDeServicoFrotasBO.Orcamento>();

            var excecoes = new LeituraFrotasRepository().ListaExcecoesProxy(idsExcecoes);
            // The Objeto text decides the branch; an exception matching none of the three strings
            // is neither updated nor deleted.
            var excecoesOS = excecoes.Where(e => e.Objeto == "Ordem de serviço").ToList();
            var excecoesOrcamento = excecoes.Where(e => e.Objeto == "Orçamento").ToList();
            var excecoesTaxaAdm = excecoes.Where(e => e.Objeto == "Taxa Adm.").ToList();

            foreach (var excecao in excecoesOS)
            {
                var ordem = repositorio.OrdensDeServicosFrotas.ConsultaOrdem(excecao.IdObjeto);
                // Only orders in the Enviado para Financeiro situation are retried; any other
                // situation leaves the exception untouched.
                if (ordem == null || ordem.SituacaoOS != "Enviado para Financeiro") continue;

                ordem.Repositorio = repositorio;
                if (!origens.ContainsKey(excecao.IdCliente))
                    continue;

                var origem = origens[excecao.IdCliente];
                foreach (var orcamento in ordem.Orcamentos)
                {
                    // Each budget gets its own copy of the exception with Id reset to 0, so a
                    // failure is recorded per budget instead of reusing the stored record.
                    var excecaoEmAberto = excecao.Clona();
                    excecaoEmAberto.Id = 0;
                    // Net value after the supplier's materials and services rebate percentages,
                    // computed by the base class; it matters only when the payment terms fall back
                    // to value-based ranges.
                    var valorLiquido = calculaValorLiquidoDeOrdemDeServico(orcamento.ValorDasPecas, orcamento.ValorDosServicos, orcamento.Fornecedor.PercentagemDeRebateMateriais, orcamento.Fornecedor.PercentagemDeRebateServicos);
                    // An explicit payment form other than Padrão decides the terms; a null, empty
                    // or Padrão form falls back to the net value. A null result means no range
                    // matched.
                    var prazos = !string.IsNullOrEmpty(ordem.FormaDePagamento) && (ordem.FormaDePagamento != "Padrão") 
                        ? PrazosDePagamentoService.CalculaPrazos(ordem.FormaDePagamento) : 
                        PrazosDePagamentoService.CalculaPrazos(valorLiquido);

                    if (prazos == null)
                    {
                        // This branch points the new exception at the budget, while the original
                        // exception is still added to the resolved list once the budget loop ends.
                        excecaoEmAberto.Descricao = $"Não foi possível enquadrar a OS {ordem.NumeroDaOS} em nenhuma faixa de prazo de pagamento";
                        excecaoEmAberto.Objeto = "Orçamento";
                        excecaoEmAberto.IdObjeto = orcamento.Id;
                        excecaoEmAberto.NumeroDaOS = orcamento.NumeroDaOS;
                        excecaoEmAberto.NumeroDoOrcamento = orcamento.NumeroDoOrcamento;
                        excecoesEmAberto.Add(excecaoEmAberto);
                        continue;
                    }

                    var ordemDeCompra = ordem.CriaOrdemDeCompra(origem, orcamento, IdEmpresa, ItemDeEstoquePecas, ItemDeEstoqueServicos, prazos);
                    if (ordemDeCompra == null)
                    {
                        // When no purchase order is produced, the copy keeps the original
                        // description and object, changed only by its zero Id.
                        excecoesEmAberto.Add(excecaoEmAberto);
                        continue;
                    }

                    ordensDeCompra.Add(ordemDeCompra);
                }

                // Reached even when the order has no budgets, so such an exception is deleted
                // without producing anything.
                excecoesResolvidas.Add(excecao);
            }

            foreach (var excecao in excecoesOrcamento)
            {
                // Budget exceptions locate the owning order through the budget id, then pick that
                // budget from its Orcamentos.
                var ordem = repositorio.OrdensDeServicosFrotas.ConsultaOrdemDoOrcamento(excecao.IdObjeto);
                if (ordem == null) continue;

                ordem.Repositorio = repositorio;
                var orcamento = ordem.Orcamentos.FirstOrDefault(o => o.Id == excecao.IdObjeto);
                if (orcamento == null) return;

                // The supplier is matched by the budget's CNPJ; a miss rewrites the exception to
                // describe the unknown CNPJ and keeps it open.
                var fornecedor = repositorio.ClientesFornecedores.ConsultaPeloCnpj(orcamento.CnpjDoFornecedor);
                if (fornecedor == null)
                {
                    excecao.Descricao = "Cnpj do fornecedor " + orcamento.CnpjDoFornecedor.FormataCnpjCpf() + " não encontrado";
                    excecao.Objeto = "Orçamento";
                    excecao.IdObjeto = orcamento.Id;
                    excecao.NumeroDaOS = orcamento.NumeroDaOS;
                    excecao.NumeroDoOrcamento = orcamento.NumeroDoOrcamento;
                    excecoesEmAberto.Add(excecao);
                    continue;
                }

                fornecedor.Repositorio = fornecedor.Repositorio ?? repositorio;
                // The supplier id is set and the budget queued before the later checks, so
                // AtualizaOrcamentos stores it even when this exception stays open.
                orcamento.IdFornecedor = fornecedor.Id;
                orcamentosAtualizados.Add(orcamento);

                // Without a rebate launch form the exception stays open, though the supplier id
                // above is still saved.
                if (string.IsNullOrEmpty(fornecedor.FormaDeLancamentoDosRebates))
                {
                    excecao.Descricao = "Forma de lançamento do rebate não informada para o fornecedor " + fornecedor.CnpjCpf.FormataCnpjCpf();
                    excecao.Objeto = "Orçamento";
                    excecao.IdObjeto = orcamento.Id;
                    excecao.NumeroDaOS = orcamento.NumeroDaOS;
                    excecao.NumeroDoOrcamento = orcamento.NumeroDoOrcamento;
                    excecoesEmAberto.Add(excecao);
                    continue;
                }

                if (!origens.ContainsKey(excecao.IdCliente))
                    continue;

                var origem = origens[excecao.IdCliente];
                // Same net value and terms rule as in the service-order loop, except that a
                // failure here rewrites the stored exception rather than a copy.
                var valorLiquido = calculaValorLiquidoDeOrdemDeServico(orcamento.ValorDasPecas, orcamento.ValorDosServicos, orcamento.Fornecedor.PercentagemDeRebateMateriais, orcamento.Fornecedor.PercentagemDeRebateServicos);
                var prazos = !string.IsNullOrEmpty(ordem.FormaDePagamento) && (ordem.FormaDePagamento != "Padrão") 
                    ? PrazosDePagamentoService.CalculaPrazos(ordem.FormaDePagamento) : 
                    PrazosDePagamentoService.CalculaPrazos(valorLiquido);

                if (prazos == null)
                {
                    excecao.Descricao = $"Não foi possível enquadrar a OS {ordem.NumeroDaOS} em nenhuma faixa de prazo de pagamento";
                    excecao.Objeto = "Orçamento";
                    excecao.IdObjeto = orcamento.Id;
                    excecao.NumeroDaOS = orcamento.NumeroDaOS;
                    excecao.NumeroDoOrcamento = orcamento.NumeroDoOrcamento;
                    excecoesEmAberto.Add(excecao);
                    continue;
                }

                // The client is the body named by the order's empenho CNPJ; when it is missing,
                // the exception is pointed back at the service order with no budget number.
                var cliente = repositorio.ClientesFornecedores.ConsultaPeloCnpj(ordem.CnpjDoOrgaoDoEmpenho);
                if (cliente == null)
                {
                    excecao.Descricao = "Cnpj do órgão do empenho " + ordem.CnpjDoOrgaoDoEmpenho.FormataCnpjCpf() + " não encontrado";
                    excecao.Objeto = "Ordem de serviço";
                    excecao.IdObjeto = ordem.Id;
                    excecao.NumeroDaOS = ordem.NumeroDaOS;
                    excecao.NumeroDoOrcamento = null;
                    excecoesEmAberto.Add(excecao);
                    continue;
                }

                cliente.Repositorio = cliente.Repositorio ?? repositorio;
                OrdemDeCompraBO ordemDeCompra;

                // A Faturada order gets its billable before the purchase order is attempted, so
                // that billable is already in the list if CriaOrdemDeCompra returns null below.
                if (ordem.SituacaoOS == "Faturada")
                {
                    var faturavel = ordem.CriaFaturavel(origem);
                    faturaveis.Add(faturavel);
                }

                ordemDeCompra = ordem.CriaOrdemDeCompra(origem, orcamento, IdEmpresa, ItemDeEstoquePecas, ItemDeEstoqueServicos, prazos);

                // A null purchase order leaves the exception open with whatever description it
                // already had.
                if (ordemDeCompra == null)
                {
                    excecoesEmAberto.Add(excecao);
                    continue;
                }

                ordensDeCompra.Add(ordemDeCompra);

                // A rebate billable is added only when the supplier's rebates are launched through
                // Faturamento.
                if (fornecedor.FormaDeLancamentoDosRebates == Constants.Constants.FormasDeLancamentoDeRebates.Faturamento)
                {
                    var faturavelDeRebate = ordem.CriaFaturavelDeRebate(origem, IdEmpresa);
                    faturaveis.Add(faturavelDeRebate);
                }
                
                if (!string.IsNullOrWhiteSpace(orcamento.UrlNotaFiscalPecas)) 
                {
                    // The field holds comma-separated links. Each is trimmed, and blank entries or
                    // the literal text null or undefined, in any case, are skipped. For example, "
                    // a.pdf, null ,b.xml" yields two attachments.
                    var urlNotasFiscaisPecas = orcamento.UrlNotaFiscalPecas.Split(',');
                    foreach (var url in urlNotasFiscaisPecas)
                    {
                        var link = url.Trim();
                        if (string.IsNullOrWhiteSpace(link) || link.Equals("null", StringComparison.OrdinalIgnoreCase) || link.Equals("undefined", StringComparison.OrdinalIgnoreCase))
                            continue;

                        var extensao = Path.GetExtension(link);

                        // ToUpper makes the check case-insensitive, so nota.PDF gets the PDF type;
                        // any other extension, or none, is classed as XML.
                        var tipoDeAnexo = extensao.ToUpper() == ".PDF"
                            ? TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDePecasPdf 
                            : TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDePecasXml;

                        // Attachments are passed to the repository as they are found, before the
                        // exception is marked resolved.
                        var arquivo = criaArquivo(ordem, link, tipoDeAnexo);
                        repositorio.Arquivos.Salva(arquivo);
                    }
                }

                // Uses the same parsing and PDF-or-XML rule as the parts invoices, with the
                // services attachment types.
                if (!string.IsNullOrWhiteSpace(orcamento.UrlNotaFiscalServicos))
                {
                    var urlNotasFiscaisServicos = orcamento.UrlNotaFiscalServicos.Split(',');
                    foreach (var url in urlNotasFiscaisServicos)
                    {
                        var link = url.Trim();
                        if (string.IsNullOrWhiteSpace(link) || link.Equals("null", StringComparison.OrdinalIgnoreCase) || link.Equals("undefined", StringComparison.OrdinalIgnoreCase))
                            continue;

                        var extensao = Path.GetExtension(link);

                        var tipoDeAnexo = extensao.ToUpper() == ".PDF"
                            ? TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDeServicosPdf
                            : TipoDeAnexoDeOrdemDeServicoJMKVO.NotaFiscalDeServicosXml;

                        var arquivo = criaArquivo(ordem, link, tipoDeAnexo);
                        repositorio.Arquivos.Salva(arquivo);
                    }
                }

                // Resolved only after a purchase order was built; the attachments and billables
                // above go with it.
                excecoesResolvidas.Add(excecao);
            }

            foreach (var excecao in excecoesTaxaAdm)
            {
                // A fee that no longer exists leaves its exception as stored.
                var taxaAdm = repositorio.TaxasDeAdministracaoFrotas.ConsultaTaxa(excecao.IdObjeto);
                if (taxaAdm == null) continue;
                taxaAdm.Repositorio = repositorio;

                if (!origens.ContainsKey(excecao.IdCliente))
                    continue;

                var origem = origens[excecao.IdCliente];
                // A missing empenho body keeps the exception open, pointed at the fee with neither
                // an OS nor a budget number.
                var cliente = repositorio.ClientesFornecedores.ConsultaPeloCnpj(taxaAdm.CnpjDoOrgaoDoEmpenho);
                if (cliente == null)
                {
                    excecao.Descricao = "Cnpj do órgão do empenho " + taxaAdm.CnpjDoOrgaoDoEmpenho.FormataCnpjCpf() + " não encontrado";
                    excecao.Objeto = "Taxa Adm.";
                    excecao.IdObjeto = taxaAdm.Id;
                    excecao.NumeroDaOS = null;
                    excecao.NumeroDoOrcamento = null;
                    excecoesEmAberto.Add(excecao);
                    continue;
                }

                cliente.Repositorio = cliente.Repositorio ?? repositorio;
                // The fee billable is tied to the client found by CNPJ; a null result keeps the
                // exception open unchanged.
                var faturavel = taxaAdm.CriaFaturavel(origem, cliente.Id);
                if (faturavel == null)
                {
                    excecoesEmAberto.Add(excecao);
                    continue;
                }

                faturaveis.Add(faturavel);
                excecoesResolvidas.Add(excecao);
            }


            // Substituição das excecoes em aberto por excecoes com novo Decricao
            repositorio.Faturaveis.Salva(faturaveis);
            // These lists are handed over only after the three loops, so an exception thrown
            // inside a loop reaches none of these calls.
            repositorio.OrdensDeCompras.Salva(ordensDeCompra);
            // Open exceptions, including the per-budget copies with Id 0, are passed on with their
            // new descriptions and targets.
            repositorio.LeiturasFrotas.AtualizaExcecoes(excecoesEmAberto);
            // Exclusão dos registros de excecoes solucionadas
            repositorio.LeiturasFrotas.ExcluiExcecoes(excecoesResolvidas);
            // Stores the supplier ids assigned in the budget loop.
            repositorio.OrdensDeServicosFrotas.AtualizaOrcamentos(orcamentosAtualizados);

            // Salva os registros de Ordem de Serviço, faturaves relacionados a OS e Ordem de compra
            repositorio.SubmitChanges();
        }
    }
}

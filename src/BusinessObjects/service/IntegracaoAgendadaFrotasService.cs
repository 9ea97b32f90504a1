/*
 * Runs the scheduled fleet-order import across every configured database. For each one it opens a
 * work unit and skips the database when the JMK_LEITURA_ATIVA parameter is off. Otherwise it loads
 * the integration origins and pending service orders, groups the orders by client and hands each
 * origin's group to integraOrigem from the base class. Readings that produced exceptions are
 * collected and, when JMK_NOTIFICACAO_ATIVA is on, emailed through notificaUsuarios using the
 * account and recipients held in system parameters. The EmExecucao flag keeps a second call from
 * starting while a run is in progress.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DataAccess.Context;
using DataAccess.DAO;
using DataAccess.Entity;
using DataAccess.Repository;
using DataTransfer.DTO;
using Domain.Compras;
using Domain.Frotas;
using Domain.interfaces;
using Infra.Email;
using Newtonsoft.Json;

namespace BusinessObjects.service
{
    public class IntegracaoAgendadaFrotasService : BasicIntegracaoFrotasService
    {
        public IntegracaoAgendadaFrotasService(IRepositorio repositorio)
        {
            this.repositorio = repositorio;
        }

        /// <summary>
        /// The stateInfo argument is not read. A failure outside the per-origin try, in any
        /// database, is caught by the outer handler and ends the loop, so the remaining databases
        /// are not processed in that run.
        /// </summary>
        public void ExecutaIntegracao(object stateInfo)
        {
            // Returns at once while a previous run has not cleared the flag; the finally block
            // clears it however the run ends.
            if (EmExecucao) return;

            try
            {
                EmExecucao = true;

                foreach (string databaseName in AppDataContext.Parameters.DatabaseNames)
                {
                    WorkingUnit.InitWithoutSession(databaseName);

                    // Read right after InitWithoutSession, so it reflects the database just
                    // selected; an inactive database calls FinalizeWork before continuing,
                    // matching the FinalizeWork at the end of an active pass.
                    var estaAtiva = repositorio.ParametrosDeSistema.ValorDeParametroAsBool("JMK_LEITURA_ATIVA");
                    
                    if (!estaAtiva)
                    {
                        WorkingUnit.FinalizeWork();
                        continue;
                    }

                    WorkingUnit.StartTransaction();

                    var origens = repositorio.OrigensDeIntegracao.ListaOrigens();
                    repositorio.Associa(origens);

                    var leituras = new List<LeituraFrotasBO>();
                    var ordens = repositorio.OrdensDeServicosFrotas.ListaOrdensAImportar();
                    repositorio.Associa(ordens);
                    // Lookup keyed by IdCliente; an origin whose client has no pending orders is
                    // skipped below.
                    var ordensPorCliente = ordens.ToLookup(o => o.IdCliente);

                    foreach (var origem in origens)
                    {
                        if (!ordensPorCliente.Contains(origem.IdCliente))
                            continue;

                        var ordensDoCliente = ordensPorCliente[origem.IdCliente].ToList();
                        // Raises the origin's counters to at least the highest Sequencia and
                        // SequenciaDeOrcamento among its orders, never lowering them: a stored 7
                        // with orders at 5 and 9 becomes 9, while a stored 12 stays 12. Max never
                        // sees an empty list here because of the Contains check.
                        origem.NumeroDeOrdensDeServico = Math.Max(ordensDoCliente.Max(o => o.Sequencia), origem.NumeroDeOrdensDeServico);
                        origem.NumeroDeOrcamentos = Math.Max(ordensDoCliente.Max(o => o.SequenciaDeOrcamento), origem.NumeroDeOrcamentos);

                        // A failing origin is logged and skipped so the other origins in the same
                        // database still import.
                        try
                        {
                            var leitura = integraOrigem(origem, ordensDoCliente);
                            // Only readings with at least one exception are kept, since the list
                            // feeds only the notification.
                            if (leitura != null && leitura.Excecoes.Any()) leituras.Add(leitura);
                        }
                        catch (Exception ex)
                        {
                            LoggerWriter.Write($"{DateTime.Now:dd/MM/yyyy HH:mm}: Falha na integração frotas - {ex.Message}");
                        }
                    }

                    // Origins are saved after the loop, so the raised counters persist even for
                    // origins whose integraOrigem call threw.
                    repositorio.OrigensDeIntegracao.SalvaOrigens(origens);
                    repositorio.SubmitChanges();
                    var notificarUsuarios = new ParametroDeSistemaRepository().ValorDeParametroAsBool("JMK_NOTIFICACAO_ATIVA");
                    // Notification runs before the commit; notificaUsuarios catches failures of
                    // building and sending the message itself, so a failed email does not stop the
                    // import from committing.
                    if (notificarUsuarios && leituras.Any()) notificaUsuarios(leituras);

                    WorkingUnit.CommitTransaction();
                    WorkingUnit.FinalizeWork();
                }

                EmExecucao = false;
            }
            catch (Exception ex)
            {
                LoggerWriter.Write($"{DateTime.Now:dd/MM/yyyy HH:mm}: Falha na integração frotas - {ex.Message}");
            }
            finally
            {
                EmExecucao = false;

                // Rolls back a transaction still attached to a connection, such as one left open
                // when an exception skipped CommitTransaction; the null-conditional covers the
                // case where no database was initialized.
                var db = WorkingUnit.GetDb();
                if (db?.Transaction != null && db.Transaction.Connection != null)
                    db.Transaction.Rollback();
            }
        }

        private void notificaUsuarios(IEnumerable<LeituraFrotasBO> leituras)
        {
            // A missing account is logged and the notification dropped, without failing the run.
            var idConta = new ParametroDeSistemaRepository().ValorDeParametroAsInt("JMK_ID_CONTA_DE_EMAIL");
            var conta = new ContaDeEmailDAO().Consulta(idConta);

            if (conta == null)
            {
                LoggerWriter.Write($"{DateTime.Now:dd/MM/yyyy HH:mm}: Conta de email não encontrada");
                return;
            }

            var emailsParaNotificar = new ParametroDeSistemaRepository().ValorDeParametro("JMK_EMAILS_A_NOTIFICAR");
            var notificacao = new NotificacaoDeExcecaoFrotasFactory().CriaNotificacao(emailsParaNotificar, leituras);

            try
            {
                ParametrosParaEMail template = criaEmailDeNotificacao(conta, notificacao);
                new EmailSender().Send(template, null);
            }
            catch (Exception ex)
            {
                new LogNotificacaoDAO().IncluiLog("Falha ao enviar notificação: " + ex.Message);
            }
        }

        private ParametrosParaEMail criaEmailDeNotificacao(ContaDeEmailEntity conta, NotificacaoDeExcecaoDTO notificacao)
        {
            var template = new ParametrosParaEMail();
            template.Host = conta.ServidorSMTP;
            template.Porta = conta.Porta;
            template.NomeDoUsuario = conta.Usuario;
            template.Senha = conta.Senha;
            template.IsSslHabilitado = conta.IsSslHabilitado;
            // The sender is the account's user name, the same value used as the SMTP login.
            template.Remetente = conta.Usuario;
            // Recipients arrive as one semicolon-separated string: two entries give a two-item
            // list, and String.Split keeps an empty entry produced by a trailing semicolon.
            template.Destinatarios = notificacao.Destinatarios.Split(';').ToList();
            template.EmailsParaResposta = conta.EmailParaResposta;
            template.Assunto = notificacao.Assunto;
            template.Texto = notificacao.Texto;
            template.Token = conta.Token;
            return template;
        }
    }
}

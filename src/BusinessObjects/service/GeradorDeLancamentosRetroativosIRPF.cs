/*
 * Rebuilds IRPF entries from a start date. It loads accounting entries of the two listed origins,
 * with their related financial data preloaded, and converts the ones that pass a filter through
 * ContabilizaIRPF. It then deletes the stored IRPF entries from that date on and saves the new
 * ones in one submit. The cash-related account ids are cached per instance, while the two
 * parameter properties are read again on every access.
 */
using DataAccess.Context;
using Domain.ContabilidadeGerencial;
using Domain.interfaces;
using System.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using Domain;
using Domain.Financeiro;
using DataAccess;

namespace BusinessObjects.service
{
    public class GeradorDeLancamentosRetroativosIRPF
    {
        private readonly IRepositorio repositorio = new Repositorio();

        List<int> idsContasContabeisRelacionadasAoCaixa;
        /// <summary>
        /// Distinct ledger accounts linked to any current account, loaded once; current accounts
        /// with no ledger account are left out.
        /// </summary>
        public List<int> IdsContasContabeisRelacionadasAoCaixa
        {
            get
            {
                if (idsContasContabeisRelacionadasAoCaixa != null) return idsContasContabeisRelacionadasAoCaixa;

                var ids = repositorio.ContasCorrentes.ListaContas().Where(c => c.IdContaContabil.HasValue).Select(c => c.IdContaContabil.Value);
                idsContasContabeisRelacionadasAoCaixa = ids.Distinct().ToList();

                return idsContasContabeisRelacionadasAoCaixa;
            }
        }

        public int IdContaDeAdiantamentosDeClientes => repositorio.ContasContabeis.ConsultaContaParametrizada("CONTA_CONTABIL_ADIANTAMENTOS_DE_CLIENTES")?.Id ?? 0;
        public bool IsConsiderarCompensacoesDeAdiantamentosAFornecedores => repositorio.ParametrosDeSistema.ValorDeParametroAsBool("CONSIDERAR_COMPENSACOES_DE_ADIANTAMENTOS_A_FORNECEDORES_NO_IRPF");

        public void GeraLancamentos(DateTime dataInicial)
        {
            var tempoInicial = DateTime.Now;

            // Raises the command timeout of the shared context to 1800 seconds for the long
            // queries and saves of this run.
            WorkingUnit.GetDb().CommandTimeout = 1800;

            var lancamentosContabeis = repositorio.LancamentosContabeis.Lista(new List<string> { "MovimentacaoFinanceira", "Adiantamento" }, dataInicial);
            repositorio.Associa(lancamentosContabeis);

            repositorio.MovimentacoesFinanceiras.CarregaPool(dataInicial);
            repositorio.AdiantamentosAFornecedores.CarregaPool(dataInicial);
            repositorio.PagamentosDeTitulos.CarregaPoolPorMovimentacaoFinanceira(dataInicial);
            repositorio.PagamentosDeTitulos.CarregaPoolPorAdiantamentoCompensado(dataInicial);
            repositorio.DebitosDeContasAPagar.CarregaPool();
            repositorio.CreditosDeContasAReceber.CarregaPool();

            var lancamentosIRPF = new List<Domain.IRPF.LancamentoIRPFBO>();

            foreach (var lancamentoContabilBO in lancamentosContabeis)
            {
                var isCaixa = lancamentoContabilBO.Origem == "ContasAPagar";
                var isDespesa = lancamentoContabilBO.IdsContasAcionadas.Intersect(IdsContasContabeisRelacionadasAoCaixa).Any();
                var isCompensacaoDeAdiantamentoDeCliente = lancamentoContabilBO.Origem == "RecebimentoDeTitulo" && lancamentoContabilBO.IdsContasAcionadas.Contains(IdContaDeAdiantamentosDeClientes);

                // An entry is skipped only when it meets none of the three conditions and the
                // supplier-advance parameter is off; with that parameter on, every loaded entry is
                // converted. Both parameter properties are queried again on each pass.
                if (!isCaixa && !isDespesa && !isCompensacaoDeAdiantamentoDeCliente && !IsConsiderarCompensacoesDeAdiantamentosAFornecedores) continue;

                var listaDeLancamentosPara = lancamentoContabilBO.ContabilizaIRPF();
                if (listaDeLancamentosPara == null) continue;

                lancamentosIRPF.AddRange(listaDeLancamentosPara);
            }

            // Deletion runs only after every conversion has finished, so an exception in the loop
            // leaves the stored entries untouched.
            repositorio.LancamentosIRPF.ExcluiLancamentosAPartirDe(dataInicial);
            repositorio.LancamentosIRPF.Salva(lancamentosIRPF);

            repositorio.SubmitChanges();

            Debug.WriteLine($"Tempo total: {(DateTime.Now - tempoInicial).TotalSeconds:#,##0} segundos");
        }
    }
}

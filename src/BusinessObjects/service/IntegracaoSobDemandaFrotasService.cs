/*
 * Runs the fleet-order import once for the current repository context and returns how many
 * exceptions the readings produced. Unlike the scheduled service, it has no per-database loop,
 * parameter checks, transaction or notifications. Orders are grouped by client and each origin
 * with pending orders goes through integraOrigem; any exception it throws propagates and skips the
 * saving of origins.
 */
using System.Linq;
using Domain.Compras;
using Domain.interfaces;

namespace BusinessObjects.service
{
    public class IntegracaoSobDemandaFrotasService : BasicIntegracaoFrotasService
    {
        public IntegracaoSobDemandaFrotasService(IRepositorio repositorio)
        {
            this.repositorio = repositorio;
        }

        public int ExecutaIntegracao()
        {
            var origens = repositorio.OrigensDeIntegracao.ListaOrigens();
            repositorio.Associa(origens);

            var ordens = repositorio.OrdensDeServicosFrotas.ListaOrdensAImportar();
            repositorio.Associa(ordens);

            var ordensPorCliente = ordens.ToLookup(o => o.IdCliente);
            int numeroDeExcecoes = 0;

            foreach (var origem in origens)
            {
                if (!ordensPorCliente.Contains(origem.IdCliente))
                    continue;

                var ordensDoCliente = ordensPorCliente[origem.IdCliente].ToList();
                // Counters only rise, to the highest sequence among the client's orders.
                origem.NumeroDeOrdensDeServico = System.Math.Max(ordensDoCliente.Max(o => o.Sequencia), origem.NumeroDeOrdensDeServico);
                origem.NumeroDeOrcamentos = System.Math.Max(ordensDoCliente.Max(o => o.SequenciaDeOrcamento), origem.NumeroDeOrcamentos);
                var leitura = integraOrigem(origem, ordensDoCliente);
                // A null reading or a null exception list counts as zero.
                numeroDeExcecoes += leitura?.Excecoes?.Count ?? 0;
            }

            repositorio.OrigensDeIntegracao.SalvaOrigens(origens);
            repositorio.SubmitChanges();

            return numeroDeExcecoes;
        }
    }
}

/*
 * Declares data access for Tenant records. Unlike the other services, no method here takes a
 * tenant id; tenants are listed, searched, found by id or matched by customer id.
 */
using System.Collections.Generic;
using EntityModels;

namespace Business.DbService
{
    public interface ITenantDbService
    {
        #region Public Methods
        /// <summary>
        /// Takes no filter argument besides the connection.
        /// </summary>
        List<Tenant> GetTenants(ConnectionConfiguration connectionConfiguration);
        Tenant FindTenant(long Id, ConnectionConfiguration connectionConfiguration);
        Tenant GetTenantsByCustomerId(string CustomerId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<Tenant> Search(string keyword, ConnectionConfiguration connectionConfiguration);
        long Add(Tenant Tenant, ConnectionConfiguration connectionConfiguration);
        bool Save(Tenant Tenant, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        #endregion
    }
}

/*
 * Passes tenant reads and writes straight to the tenant repository, with the connection settings
 * for each call. Unlike the other database services, none of these methods is scoped by a tenant
 * id: tenants are found by their own id, by customer id string or by keyword.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Providers.IRepositories;

#endregion

namespace Business.DbService
{
    public class TenantDbService : ITenantDbService
    {
        #region Properties

        private readonly ITenantRepository _ITenantRepository;

        #endregion

        #region Constructor

        public TenantDbService(ITenantRepository ITenantRepository)
        {
            _ITenantRepository = ITenantRepository;
        }

        #endregion

        #region Methods

        public List<Tenant> GetTenants(ConnectionConfiguration connectionConfiguration)
        {
            return _ITenantRepository.GetTenants(connectionConfiguration);
        }

        /// <summary>
        /// Looks up a tenant by the customer id string; the repository defines the result when
        /// nothing matches.
        /// </summary>
        public Tenant GetTenantsByCustomerId(String CustomerId, ConnectionConfiguration connectionConfiguration)
        {
            return _ITenantRepository.GetTenantsByCustomerId(CustomerId, connectionConfiguration);
        }
        
        public Tenant FindTenant(long Id, ConnectionConfiguration connectionConfiguration)
        {
            return _ITenantRepository.FindTenant(Id, connectionConfiguration);
        }

        public IEnumerable<Tenant> Search(String keyword, ConnectionConfiguration connectionConfiguration)
        {
            // ToList runs the search before returning, which gives the caller a filled list.
            return _ITenantRepository.Search(keyword, connectionConfiguration).ToList();
        }

        /// <summary>
        /// Returns the repository's long result unchanged.
        /// </summary>
        public long Add(Tenant Tenant, ConnectionConfiguration connectionConfiguration)
        {
            return _ITenantRepository.Add(Tenant, connectionConfiguration);
        }

        public bool Save(Tenant Tenant, ConnectionConfiguration connectionConfiguration)
        {
            return _ITenantRepository.Save(Tenant, connectionConfiguration);
        }

        public bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration)
        {
            return _ITenantRepository.Delete(entityBase, connectionConfiguration);
        }

        #endregion
    }
}

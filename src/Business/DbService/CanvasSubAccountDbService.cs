/*
 * Passes sub-account queries and writes straight to the repository and adds no checks or logic of
 * its own; each call carries the tenant and connection settings to use. The department lookup is
 * the one the course logic uses to find where a new course is posted, and that logic treats a null
 * result as a bad request.
 */
#region

using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Providers.IRepositories;

#endregion

namespace Business.DbService
{
    public class CanvasSubAccountDbService : ICanvasSubAccountDbService
    {
        #region Properties

        /// <summary>
        /// The only dependency; every method forwards to it with the same arguments.
        /// </summary>
        private readonly ICanvasSubAccountRepository _ICanvasSubAccountRepository;

        #endregion

        #region Constructor

        public CanvasSubAccountDbService
            (ICanvasSubAccountRepository ICanvasSubAccountRepository)
        {
            _ICanvasSubAccountRepository = ICanvasSubAccountRepository;
        }

        #endregion

        #region Methods
        public List<CanvasSubAccount> GetCanvasSubAccounts(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasSubAccountRepository.GetCanvasSubAccounts(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// Returns the repository's result as it is; CreateFactory puts its CanvasSubAccountId into
        /// the course URL.
        /// </summary>
        public CanvasSubAccount GetCanvasSubAccountsByDepartmentId(long TenantId, long DepartmentId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasSubAccountRepository.GetCanvasSubAccountsByDepartmentId(TenantId, DepartmentId, connectionConfiguration);
        }
        
        public CanvasSubAccount FindCanvasSubAccount(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasSubAccountRepository.FindCanvasSubAccount(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// ToList runs the repository query before returning, so the caller gets a filled list
        /// rather than a deferred sequence.
        /// </summary>
        public IEnumerable<CanvasSubAccount> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasSubAccountRepository.Search(TenantId, keyword, connectionConfiguration).ToList();
        }

        public long Add(CanvasSubAccount CanvasSubAccount, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasSubAccountRepository.Add(CanvasSubAccount, connectionConfiguration);
        }

        public bool Save(CanvasSubAccount CanvasSubAccount, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasSubAccountRepository.Save(CanvasSubAccount, connectionConfiguration);
        }

        public bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasSubAccountRepository.Delete(entityBase, connectionConfiguration);
        }

        #endregion
    }
}

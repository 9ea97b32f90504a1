/*
 * Declares data access for CanvasSubAccount records. Each call carries its own
 * ConnectionConfiguration. Listing and search are scoped by tenant id, while lookup by sub-account
 * id is not.
 */
using System.Collections.Generic;
using EntityModels;

namespace Business.DbService
{
    public interface ICanvasSubAccountDbService
    {
        #region Public Methods
        List<CanvasSubAccount> GetCanvasSubAccounts(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasSubAccount FindCanvasSubAccount(long CanvasSubAccountId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Returns a single sub-account matched by a numeric department id within a tenant; the
        /// plural name does not mean a list.
        /// </summary>
        CanvasSubAccount GetCanvasSubAccountsByDepartmentId(long TenantId, long DepartmentId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasSubAccount> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);
        long Add(CanvasSubAccount CanvasSubAccount, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasSubAccount CanvasSubAccount, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        #endregion
    }
}

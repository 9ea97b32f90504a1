/*
 * Declares data access for CanvasOAuth2Configuration records, with list, find, search, add, save
 * and delete operations. The ConnectionConfiguration argument is passed on every call, so callers
 * pick the connection each time. Delete takes an EntityBase rather than the configuration type.
 */
using System.Collections.Generic;
using EntityModels;

namespace Business.DbService
{
    public interface ICanvasOAuth2ConfigurationDbService
    {
        #region Public Methods
        List<CanvasOAuth2Configuration> GetCanvasOAuth2Configurations(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasOAuth2Configuration FindCanvasOAuth2Configuration(long CanvasOAuth2ConfigurationId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Returns one configuration, not a list, matched by a string customer id inside the given
        /// tenant.
        /// </summary>
        CanvasOAuth2Configuration GetCanvasOAuth2ConfigurationsByCustomerId(long TenantId, string CustomerId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasOAuth2Configuration> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);
        long Add(CanvasOAuth2Configuration CanvasOAuth2Configuration, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasOAuth2Configuration CanvasOAuth2Configuration, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        #endregion
    }
}

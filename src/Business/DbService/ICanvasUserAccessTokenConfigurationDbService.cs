/*
 * Declares data access for CanvasUserAccessTokenConfiguration records, passing a
 * ConnectionConfiguration on each call. Configurations can be fetched for a tenant, by
 * telreLiaUserSid within a tenant, by tenant alone, or by their own id.
 */
using System.Collections.Generic;
using EntityModels;

namespace Business.DbService
{
    public interface ICanvasUserAccessTokenConfigurationDbService
    {
        #region Public Methods
        List<CanvasUserAccessTokenConfiguration> GetCanvasUserAccessTokenConfigurations(long TenantId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Returns one configuration matched by the string telreLiaUserSid inside the given tenant.
        /// </summary>
        CanvasUserAccessTokenConfiguration GetCanvasUserAccessTokenConfigurationsBytelreLiaUserSid(long TenantId, string telreLiaUserSid, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Takes no customer id argument despite its name; only the tenant id and the connection
        /// are supplied, and a single configuration comes back.
        /// </summary>
        CanvasUserAccessTokenConfiguration GetCanvasUserAccessTokenConfigurationsByCustomerId(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasUserAccessTokenConfiguration FindCanvasUserAccessTokenConfiguration(long CanvasUserAccessTokenConfigurationId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasUserAccessTokenConfiguration> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);
        long Add(CanvasUserAccessTokenConfiguration CanvasUserAccessTokenConfiguration, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasUserAccessTokenConfiguration CanvasUserAccessTokenConfiguration, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        #endregion
    }
}

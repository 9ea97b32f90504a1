/*
 * Forwards reads and writes of Canvas user access token configurations to the repository
 * unchanged, each with the tenant id and connection settings for the call. A lookup can go by
 * tenant together with escWorksUserSid, by tenant alone under two method names, as a full list for
 * the tenant, or by keyword search. Add returns a long, and Save and Delete return a bool, exactly
 * as the repository reports them.
 */
#region

using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Providers.IRepositories;

#endregion

namespace Business.DbService
{
    public class CanvasUserAccessTokenConfigurationDbService : ICanvasUserAccessTokenConfigurationDbService
    {
        #region Properties

        /// <summary>
        /// The single repository that every method delegates to.
        /// </summary>
        private readonly ICanvasUserAccessTokenConfigurationRepository _ICanvasUserAccessTokenConfigurationRepository;

        #endregion

        #region Constructor

        public CanvasUserAccessTokenConfigurationDbService
            (ICanvasUserAccessTokenConfigurationRepository ICanvasUserAccessTokenConfigurationRepository)
        {
            _ICanvasUserAccessTokenConfigurationRepository = ICanvasUserAccessTokenConfigurationRepository;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Narrows the lookup to one configuration using both the tenant and the user sid; the
        /// repository decides what comes back when nothing matches.
        /// </summary>
        public CanvasUserAccessTokenConfiguration GetCanvasUserAccessTokenConfigurationsByescWorksUserSid(long TenantId, string escWorksUserSid, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.GetCanvasUserAccessTokenConfigurationsByescWorksUserSid(TenantId, escWorksUserSid, connectionConfiguration);
        }

        /// <summary>
        /// Takes only the tenant id and the connection; no customer id is passed to the repository.
        /// </summary>
        public CanvasUserAccessTokenConfiguration GetCanvasUserAccessTokenConfigurationsByCustomerId(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.GetCanvasUserAccessTokenConfigurationsByCustomerId(TenantId, connectionConfiguration);
        }
        
        public List<CanvasUserAccessTokenConfiguration> GetCanvasUserAccessTokenConfigurations(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.GetCanvasUserAccessTokenConfigurations(TenantId, connectionConfiguration);
        }
        
        public CanvasUserAccessTokenConfiguration FindCanvasUserAccessTokenConfiguration(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.FindCanvasUserAccessTokenConfiguration(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// ToList evaluates the repository query here, so the caller receives a materialized list.
        /// </summary>
        public IEnumerable<CanvasUserAccessTokenConfiguration> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.Search(TenantId, keyword, connectionConfiguration).ToList();
        }

        public long Add(CanvasUserAccessTokenConfiguration CanvasUserAccessTokenConfiguration, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.Add(CanvasUserAccessTokenConfiguration, connectionConfiguration);
        }

        public bool Save(CanvasUserAccessTokenConfiguration CanvasUserAccessTokenConfiguration, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.Save(CanvasUserAccessTokenConfiguration, connectionConfiguration);
        }

        public bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasUserAccessTokenConfigurationRepository.Delete(entityBase, connectionConfiguration);
        }

        #endregion
    }
}

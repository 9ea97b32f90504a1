/*
 * Gives callers access to stored CanvasOAuth2Configuration records by passing every call,
 * unchanged, to an injected ICanvasOAuth2ConfigurationRepository. Each call is scoped by the
 * caller's TenantId and runs against the caller's ConnectionConfiguration. No validation, mapping
 * or error handling is added, and only Search changes the result, turning it into a List.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Business.DbService;
using Providers.IRepositories;


namespace Business.DbService
{
    public class CanvasOAuth2ConfigurationDbService: ICanvasOAuth2ConfigurationDbService 
    {
        /// <summary>
        /// Set once in the constructor, with no null check, and used by every method.
        /// </summary>
        private readonly ICanvasOAuth2ConfigurationRepository _ICanvasOAuth2ConfigurationRepository;
        public CanvasOAuth2ConfigurationDbService(ICanvasOAuth2ConfigurationRepository ICanvasOAuth2ConfigurationRepository)
        {
            _ICanvasOAuth2ConfigurationRepository = ICanvasOAuth2ConfigurationRepository;
        }

        public List<CanvasOAuth2Configuration> GetCanvasOAuth2Configurations(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasOAuth2ConfigurationRepository.GetCanvasOAuth2Configurations(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// Unlike the other Canvas services, the second lookup here is by CustomerId rather than
        /// CanvasSisId. The string reaches the repository untouched, so matching rules such as case
        /// sensitivity are set there.
        /// </summary>
        public CanvasOAuth2Configuration GetCanvasOAuth2ConfigurationsByCustomerId(Int64 TenantId, string CustomerId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasOAuth2ConfigurationRepository.GetCanvasOAuth2ConfigurationsByCustomerId(TenantId, CustomerId, connectionConfiguration);
        }

        public CanvasOAuth2Configuration FindCanvasOAuth2Configuration(Int64 TenantId,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasOAuth2ConfigurationRepository.FindCanvasOAuth2Configuration(TenantId, connectionConfiguration);
        }

        public IEnumerable<CanvasOAuth2Configuration> Search(Int64 TenantId, string keyword,
ConnectionConfiguration connectionConfiguration)
        {
            // ToList enumerates the repository result during this call. A null result would make
            // it throw ArgumentNullException.
            return _ICanvasOAuth2ConfigurationRepository.Search(TenantId,keyword,connectionConfiguration).ToList();
        }

        public Int64 Add(CanvasOAuth2Configuration CanvasOAuth2Configuration,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasOAuth2ConfigurationRepository.Add(CanvasOAuth2Configuration, connectionConfiguration);
        }

        public bool Save(CanvasOAuth2Configuration CanvasOAuth2Configuration,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasOAuth2ConfigurationRepository.Save(CanvasOAuth2Configuration, connectionConfiguration);
        }

        public bool Delete(EntityBase entityBase ,ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasOAuth2ConfigurationRepository.Delete(entityBase,connectionConfiguration);
        }
    }
}

/*
 * Forwards reads and writes of CanvasUser records to the user repository, each with the connection
 * settings for the call. GetUsers, FindUser and Search take a tenant id, while
 * FindUserByescWorksUserSid looks a user up by sid alone.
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
    public class UserDbService : IUserDbService
    {
        #region Properties

        /// <summary>
        /// The one repository that all methods delegate to.
        /// </summary>
        private readonly IUserRepository _IUserRepository;

        #endregion

        #region Constructor

        public UserDbService
            (IUserRepository IUserRepository)
        {
            _IUserRepository = IUserRepository;
        }

        #endregion

        #region Methods

        public List<CanvasUser> GetUsers(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _IUserRepository.GetUsers(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// Takes only the tenant id, so which single user comes back is left to the repository.
        /// </summary>
        public CanvasUser FindUser(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _IUserRepository.FindUser(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// No tenant id is passed, so the lookup goes by sid only.
        /// </summary>
        public CanvasUser FindUserByescWorksUserSid(String escWorksUserSid, ConnectionConfiguration connectionConfiguration)
        {
            return _IUserRepository.FindUserByescWorksUserSid(escWorksUserSid, connectionConfiguration);
        }

        public IEnumerable<CanvasUser> Search(long TenantId, String keyword, ConnectionConfiguration connectionConfiguration)
        {
            // ToList materializes the repository's results before returning.
            return _IUserRepository.Search(TenantId, keyword, connectionConfiguration).ToList();
        }

        public long Add(CanvasUser User, ConnectionConfiguration connectionConfiguration)
        {
            return _IUserRepository.Add(User, connectionConfiguration);
        }

        public bool Save(CanvasUser User, ConnectionConfiguration connectionConfiguration)
        {
            return _IUserRepository.Save(User, connectionConfiguration);
        }

        public bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration)
        {
            return _IUserRepository.Delete(entityBase, connectionConfiguration);
        }

        #endregion
    }
}

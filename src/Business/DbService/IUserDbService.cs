/*
 * Declares data access for CanvasUser records, passing a ConnectionConfiguration on each call.
 * Listing and search are tenant-scoped, while the lookups by user id and telreLiaUserSid are not.
 */
using System.Collections.Generic;
using EntityModels;

namespace Business.DbService
{
    public interface IUserDbService
    {
        #region Public Methods
        List<CanvasUser> GetUsers(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasUser FindUser(long UserId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// The signature carries no tenant id, so the match on telreLiaUserSid is not narrowed to a
        /// tenant by its arguments.
        /// </summary>
        CanvasUser FindUserBytelreLiaUserSid(string telreLiaUserSid, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasUser> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);
        long Add(CanvasUser User, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasUser User, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        #endregion
    }
}

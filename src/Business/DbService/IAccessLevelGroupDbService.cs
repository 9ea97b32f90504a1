/*
 * Declares list, add, save and delete operations over CanvasOAuth2Configuration records; unlike
 * the other database services here, none of them takes a ConnectionConfiguration.
 */
using System.Collections.Generic;

namespace Business.DbService
{
    public interface IAccessLevelGroupDbService
    {
        List<EntityModels.CanvasOAuth2Configuration> GetCanvasOAuth2Configurations(long TenantId);
        long Add(EntityModels.CanvasOAuth2Configuration AccessLevelGroup);
        bool Save(EntityModels.CanvasOAuth2Configuration AccessLevelGroup);
        bool Delete(EntityModels.EntityBase entityBase);
    }
}

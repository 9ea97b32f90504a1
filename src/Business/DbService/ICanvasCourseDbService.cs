/*
 * Declares lookup, search and write operations for CanvasCourse records; every member takes a
 * ConnectionConfiguration carrying the environment and database to use.
 */
using EntityModels;
using System.Collections.Generic;

namespace Business.DbService
{  
    public interface ICanvasCourseDbService
    {

        List<CanvasCourse> GetCanvasCourses(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasCourse FindCanvasCourse(long CanvasCourseId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Matches on a tenant and a SIS id string and returns one CanvasCourse rather than a list.
        /// </summary>
        CanvasCourse GetCanvasCoursesByCanvasSisId(long TenantId, string CanvasSisId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasCourse> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);


        long Add(CanvasCourse CanvasCourse, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasCourse CanvasCourse, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
    }
}

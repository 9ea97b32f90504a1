/*
 * Declares lookup, search and write operations for CanvasEnrollment records; every member takes a
 * ConnectionConfiguration carrying the environment and database to use.
 */
using EntityModels;
using System.Collections.Generic;

namespace Business.DbService
{ 
    public interface ICanvasEnrollmentDbService
    {
        List<CanvasEnrollment> GetCanvasEnrollments(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasEnrollment FindCanvasEnrollment(long CanvasEnrollmentId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Matches on a tenant and a SIS id string and returns one CanvasEnrollment rather than a
        /// list.
        /// </summary>
        CanvasEnrollment GetCanvasEnrollmentsByCanvasSisId(long TenantId, string CanvasSisId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasEnrollment> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);

        long Add(CanvasEnrollment CanvasEnrollment, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasEnrollment CanvasEnrollment, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Same signature as in ICanvasActiveEnrollmentCourseDbService, returning
        /// CanvasActiveEnrollmentDto rows rather than CanvasEnrollment entities.
        /// </summary>
        List<CanvasActiveEnrollmentDto> GetActiveEnrollmentCourses(long TenantId, ConnectionConfiguration connectionConfiguration);
    }
}

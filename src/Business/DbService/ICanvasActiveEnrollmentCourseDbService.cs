/*
 * Declares lookup, search and write operations for CanvasActiveEnrollmentCourse records; every
 * member takes a ConnectionConfiguration carrying the environment and database to use.
 */
using EntityModels;
using System.Collections.Generic;

namespace Business.DbService
{  
    public interface ICanvasActiveEnrollmentCourseDbService
    {

        List<CanvasActiveEnrollmentCourse> GetCanvasActiveEnrollmentCourses(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasActiveEnrollmentCourse FindCanvasActiveEnrollmentCourse(long CanvasActiveEnrollmentCourseId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Matches on a tenant and a SIS id string and returns one record rather than a list.
        /// </summary>
        CanvasActiveEnrollmentCourse GetCanvasActiveEnrollmentCoursesByCanvasSisId(long TenantId, string CanvasSisId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasActiveEnrollmentCourse> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);

        /// <summary>
        /// Returns a long, while Save and Delete return bool.
        /// </summary>
        long Add(CanvasActiveEnrollmentCourse CanvasActiveEnrollmentCourse, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasActiveEnrollmentCourse CanvasActiveEnrollmentCourse, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Returns CanvasActiveEnrollmentDto rows rather than entities; ICanvasEnrollmentDbService
        /// declares the same signature.
        /// </summary>
        List<CanvasActiveEnrollmentDto> GetActiveEnrollmentCourses(long TenantId, ConnectionConfiguration connectionConfiguration);
    }
}

/*
 * Declares the data-access contract for CanvasGrade records. Every method receives a
 * ConnectionConfiguration on each call rather than holding one. Listing, SIS lookup, search and
 * enrollment queries are scoped by a tenant id; lookup by grade id is not.
 */
using System.Collections.Generic;
using EntityModels;

namespace Business.DbService
{
    public interface ICanvasGradeDbService
    {
        #region Public Methods
        List<CanvasGrade> GetCanvasGrades(long TenantId, ConnectionConfiguration connectionConfiguration);
        CanvasGrade FindCanvasGrade(long CanvasGradeId, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Despite the plural name, returns a single CanvasGrade matched within a tenant by a
        /// string SIS id.
        /// </summary>
        CanvasGrade GetCanvasGradesByCanvasSisId(long TenantId, string CanvasSisId, ConnectionConfiguration connectionConfiguration);
        IEnumerable<CanvasGrade> Search(long TenantId, string keyword, ConnectionConfiguration connectionConfiguration);
        long Add(CanvasGrade CanvasGrade, ConnectionConfiguration connectionConfiguration);
        bool Save(CanvasGrade CanvasGrade, ConnectionConfiguration connectionConfiguration);
        bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration);
        /// <summary>
        /// Returns CanvasActiveEnrollmentDto rows for one tenant rather than CanvasGrade entities.
        /// </summary>
        List<CanvasActiveEnrollmentDto> GetActiveEnrollmentCourses(long TenantId, ConnectionConfiguration connectionConfiguration);
        #endregion
    }
}

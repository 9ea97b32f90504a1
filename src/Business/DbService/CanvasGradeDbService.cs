/*
 * Gives callers access to stored CanvasGrade records through an injected ICanvasGradeRepository.
 * Each method hands its tenant id, entity or search text and connection configuration straight to
 * the matching repository method and returns the result as is. No caching or error handling is
 * added, so exceptions from the repository reach the caller. Search alone adds a step, copying the
 * result into a List.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Business.DbService;
using Providers.IRepositories;


namespace Business.DbService
{
    public class CanvasGradeDbService: ICanvasGradeDbService 
    {
        private readonly ICanvasGradeRepository _ICanvasGradeRepository;
        public CanvasGradeDbService(ICanvasGradeRepository ICanvasGradeRepository)
        {
            _ICanvasGradeRepository = ICanvasGradeRepository;
        }

        public List<CanvasGrade> GetCanvasGrades(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasGradeRepository.GetCanvasGrades(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// Looks up one grade by its CanvasSisId string within the tenant. The id is passed through
        /// exactly as given, with no trimming or null check here.
        /// </summary>
        public CanvasGrade GetCanvasGradesByCanvasSisId(Int64 TenantId, string CanvasSisId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasGradeRepository.GetCanvasGradesByCanvasSisId(TenantId, CanvasSisId, connectionConfiguration);
        }

        public CanvasGrade FindCanvasGrade(Int64 TenantId,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasGradeRepository.FindCanvasGrade(TenantId, connectionConfiguration);
        }

        public IEnumerable<CanvasGrade> Search(Int64 TenantId, string keyword,
ConnectionConfiguration connectionConfiguration)
        {
            // Materializing with ToList means the caller receives a finished list. ToList would
            // throw ArgumentNullException if the repository returned null.
            return _ICanvasGradeRepository.Search(TenantId,keyword,connectionConfiguration).ToList();
        }

        public Int64 Add(CanvasGrade CanvasGrade,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasGradeRepository.Add(CanvasGrade, connectionConfiguration);
        }

        public bool Save(CanvasGrade CanvasGrade,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasGradeRepository.Save(CanvasGrade, connectionConfiguration);
        }

        /// <summary>
        /// Accepts any EntityBase and returns the repository's success flag without change.
        /// </summary>
        public bool Delete(EntityBase entityBase ,ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasGradeRepository.Delete(entityBase,connectionConfiguration);
        }

        public List<CanvasActiveEnrollmentDto> GetActiveEnrollmentCourses(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasGradeRepository.GetActiveEnrollmentCourses(TenantId, connectionConfiguration);
        }
    }
}

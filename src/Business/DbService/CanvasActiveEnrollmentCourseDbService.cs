/*
 * Gives callers access to stored CanvasActiveEnrollmentCourse records by passing each call
 * straight to an injected ICanvasActiveEnrollmentCourseRepository. The tenant id and connection
 * configuration go through unchanged. This class does no validation, caching or mapping of its
 * own, so callers get whatever the repository returns or throws. The only step it adds is that
 * Search copies its result into a List.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Business.DbService;
using Providers.IRepositories;


namespace Business.DbService
{
    public class CanvasActiveEnrollmentCourseDbService: ICanvasActiveEnrollmentCourseDbService 
    {
        /// <summary>
        /// The constructor stores whatever repository it is given and does not check it for null. A
        /// null repository would only show up as a NullReferenceException on the first method call.
        /// </summary>
        private readonly ICanvasActiveEnrollmentCourseRepository _ICanvasActiveEnrollmentCourseRepository;
        public CanvasActiveEnrollmentCourseDbService(ICanvasActiveEnrollmentCourseRepository ICanvasActiveEnrollmentCourseRepository)
        {
            _ICanvasActiveEnrollmentCourseRepository = ICanvasActiveEnrollmentCourseRepository;
        }

        public List<CanvasActiveEnrollmentCourse> GetCanvasActiveEnrollmentCourses(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasActiveEnrollmentCourseRepository.GetCanvasActiveEnrollmentCourses(TenantId, connectionConfiguration);
        }

        public CanvasActiveEnrollmentCourse GetCanvasActiveEnrollmentCoursesByCanvasSisId(Int64 TenantId, string CanvasSisId,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasActiveEnrollmentCourseRepository.GetCanvasActiveEnrollmentCoursesByCanvasSisId(TenantId, CanvasSisId, connectionConfiguration);
        }

        public CanvasActiveEnrollmentCourse FindCanvasActiveEnrollmentCourse(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasActiveEnrollmentCourseRepository.FindCanvasActiveEnrollmentCourse(TenantId, connectionConfiguration);
        }

        public IEnumerable<CanvasActiveEnrollmentCourse> Search(Int64 TenantId, string keyword, ConnectionConfiguration connectionConfiguration)
        {
            // ToList enumerates the repository's sequence inside this call, so the caller gets a
            // complete list rather than a deferred query. If the repository returned null, ToList
            // would throw ArgumentNullException.
            return _ICanvasActiveEnrollmentCourseRepository.Search(TenantId, keyword, connectionConfiguration).ToList();
        }

        public Int64 Add(CanvasActiveEnrollmentCourse CanvasActiveEnrollmentCourse, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasActiveEnrollmentCourseRepository.Add(CanvasActiveEnrollmentCourse, connectionConfiguration);
        }

        public bool Save(CanvasActiveEnrollmentCourse CanvasActiveEnrollmentCourse, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasActiveEnrollmentCourseRepository.Save(CanvasActiveEnrollmentCourse, connectionConfiguration);
        }

        public bool Delete(EntityBase entityBase, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasActiveEnrollmentCourseRepository.Delete(entityBase, connectionConfiguration);
        }

        /// <summary>
        /// Returns CanvasActiveEnrollmentDto projections rather than entities, scoped only by
        /// tenant. Any rule about which enrollments count as active is applied by the repository,
        /// not here.
        /// </summary>
        public List<CanvasActiveEnrollmentDto> GetActiveEnrollmentCourses(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasActiveEnrollmentCourseRepository.GetActiveEnrollmentCourses(TenantId, connectionConfiguration);
        }
    }
}

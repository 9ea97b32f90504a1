/*
 * Gives callers access to stored CanvasEnrollment records by passing every call, with the same
 * tenant id and connection configuration, to an injected ICanvasEnrollmentRepository. Nothing is
 * checked or transformed on the way in or out, and repository exceptions reach the caller
 * unchanged. Search copies its result into a List. GetActiveEnrollmentCourses returns DTOs rather
 * than CanvasEnrollment entities.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Business.DbService;
using Providers.IRepositories;


namespace Business.DbService
{
    public class CanvasEnrollmentDbService: ICanvasEnrollmentDbService 
    {
        /// <summary>
        /// This is the only dependency and the only state the class has. It is set once in the
        /// constructor without a null check and is never replaced.
        /// </summary>
        private readonly ICanvasEnrollmentRepository _ICanvasEnrollmentRepository;
        public CanvasEnrollmentDbService(ICanvasEnrollmentRepository ICanvasEnrollmentRepository)
        {
            _ICanvasEnrollmentRepository = ICanvasEnrollmentRepository;
        }

        public List<CanvasEnrollment> GetCanvasEnrollments(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasEnrollmentRepository.GetCanvasEnrollments(TenantId, connectionConfiguration);
        }

        public CanvasEnrollment GetCanvasEnrollmentsByCanvasSisId(Int64 TenantId, string CanvasSisId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasEnrollmentRepository.GetCanvasEnrollmentsByCanvasSisId(TenantId, CanvasSisId, connectionConfiguration);
        }

        public CanvasEnrollment FindCanvasEnrollment(Int64 TenantId,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasEnrollmentRepository.FindCanvasEnrollment(TenantId, connectionConfiguration);
        }

        public IEnumerable<CanvasEnrollment> Search(Int64 TenantId, string keyword,
ConnectionConfiguration connectionConfiguration)
        {
            // ToList makes the query run during this call rather than on the caller's first
            // enumeration. A null sequence from the repository would throw ArgumentNullException
            // here.
            return _ICanvasEnrollmentRepository.Search(TenantId,keyword,connectionConfiguration).ToList();
        }

        public Int64 Add(CanvasEnrollment CanvasEnrollment,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasEnrollmentRepository.Add(CanvasEnrollment, connectionConfiguration);
        }

        public bool Save(CanvasEnrollment CanvasEnrollment,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasEnrollmentRepository.Save(CanvasEnrollment, connectionConfiguration);
        }

        public bool Delete(EntityBase entityBase ,ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasEnrollmentRepository.Delete(entityBase,connectionConfiguration);
        }

        /// <summary>
        /// Returns the same CanvasActiveEnrollmentDto type as the active-enrollment-course service,
        /// but takes it from the enrollment repository.
        /// </summary>
        public List<CanvasActiveEnrollmentDto> GetActiveEnrollmentCourses(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasEnrollmentRepository.GetActiveEnrollmentCourses(TenantId, connectionConfiguration);
        }
    }
}

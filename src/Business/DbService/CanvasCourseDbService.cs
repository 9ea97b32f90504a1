/*
 * Gives callers access to stored CanvasCourse records. Every method passes its arguments unchanged
 * to the injected ICanvasCourseRepository and returns its result. Tenant scoping and the choice of
 * database connection therefore depend entirely on the TenantId and ConnectionConfiguration the
 * caller supplies. Search differs only in copying the repository's sequence into a List before
 * returning it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EntityModels;
using Business.DbService;
using Providers.IRepositories;


namespace Business.DbService
{
    public class CanvasCourseDbService: ICanvasCourseDbService 
    {
        private readonly ICanvasCourseRepository _ICanvasCourseRepository;
        public CanvasCourseDbService(ICanvasCourseRepository ICanvasCourseRepository)
        {
            _ICanvasCourseRepository = ICanvasCourseRepository;
        }

        public List<CanvasCourse> GetCanvasCourses(Int64 TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasCourseRepository.GetCanvasCourses(TenantId, connectionConfiguration);
        }

        public CanvasCourse GetCanvasCoursesByCanvasSisId(Int64 TenantId, string CanvasSisId, ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasCourseRepository.GetCanvasCoursesByCanvasSisId(TenantId, CanvasSisId, connectionConfiguration);
        }

        public CanvasCourse FindCanvasCourse(Int64 TenantId,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasCourseRepository.FindCanvasCourse(TenantId, connectionConfiguration);
        }

        public IEnumerable<CanvasCourse> Search(Int64 TenantId, string keyword,
ConnectionConfiguration connectionConfiguration)
        {
            // The repository's sequence is enumerated here rather than later by the caller. A null
            // sequence would make ToList throw ArgumentNullException.
            return _ICanvasCourseRepository.Search(TenantId,keyword,connectionConfiguration).ToList();
        }

        public Int64 Add(CanvasCourse CanvasCourse,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasCourseRepository.Add(CanvasCourse, connectionConfiguration);
        }

        public bool Save(CanvasCourse CanvasCourse,
ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasCourseRepository.Save(CanvasCourse, connectionConfiguration);
        }

        /// <summary>
        /// Takes the EntityBase base type rather than CanvasCourse, so any entity can be passed in.
        /// The returned flag is the repository's own result, unchanged.
        /// </summary>
        public bool Delete(EntityBase entityBase ,ConnectionConfiguration connectionConfiguration)
        {
            return _ICanvasCourseRepository.Delete(entityBase,connectionConfiguration);
        }
    }
}

/*
 * Creates or updates a course on the Canvas platform under a department's sub-account, stores the
 * platform's reply in the local Canvas Api database and, after a fresh create, enrolls the
 * request's teacher. CreateFactory drives the whole flow. It gets a prepared ApiAppDto from the
 * factory, resolves the sub-account and looks up the course by its cleaned SIS id. It then takes
 * either the update route (target api/v1/courses/{id} with the CourseUpdate payload) or the create
 * route (api/v1/accounts/{subAccount}/courses with the Course payload). Both routes send through
 * apiAppLogic.Create and write a row from the returned entity, and only the create route calls
 * EnrollInstructorInCourse.
 */
using EntityModels;
using Newtonsoft.Json;
using System;
using System.Net;

using Business.DbService;

namespace Business.ApplicationService
{
    /// <summary>
    /// Keeps no per-call state beyond its injected collaborators; each CreateFactory call carries
    /// its data in the ApiAppDto it builds and returns.
    /// </summary>
    public class CanvasCourseAppLogic : ICanvasCourseAppLogic
    {
        /// <summary>
        /// Sends the prepared request on both routes; the DTO it returns, not the one passed in,
        /// carries the status and the platform's course in TReturnEntity.
        /// </summary>
        private readonly ICanvasApiAppLogic<CanvasCourseCreate> apiAppLogic;
        /// <summary>
        /// Turns the incoming CanvasApiDto into an ApiAppDto with token and connection data; any
        /// status other than OK ends CreateFactory at once.
        /// </summary>
        private readonly ICanvasApiAppFactory<CanvasCourseCreate> canvasApiAppFactory;
        /// <summary>
        /// Looks up courses by SIS id to choose between update and create, and stores the
        /// platform's result: Save on the update route, Add on the create route.
        /// </summary>
        private readonly ICanvasCourseDbService canvasCourseDbService;
        /// <summary>
        /// Resolves the department to the sub-account whose id forms the create URL.
        /// </summary>
        private readonly ICanvasSubAccountDbService canvasSubAccountDbService;
        /// <summary>
        /// Receives the teacher enrollment that is built after a new course is created.
        /// </summary>
        private readonly ICanvasEnrollmentAppLogic canvasEnrollmentAppLogic;

        public CanvasCourseAppLogic
            (ICanvasApiAppLogic<CanvasCourseCreate> IApiAppLogic,
            ICanvasApiAppFactory<CanvasCourseCreate> ICanvasApiAppFactory,
            ICanvasCourseDbService ICanvasCourseDbService,
            ICanvasSubAccountDbService ICanvasSubAccountDbService,
            ICanvasEnrollmentAppLogic ICanvasEnrollmentAppLogic)
        {
            apiAppLogic = IApiAppLogic;
            canvasApiAppFactory = ICanvasApiAppFactory;
            canvasCourseDbService = ICanvasCourseDbService;
            canvasSubAccountDbService = ICanvasSubAccountDbService;
            canvasEnrollmentAppLogic = ICanvasEnrollmentAppLogic;
        }

        /// <summary>
        /// Returns the factory's DTO unchanged when it is not OK, and a BadRequest when the
        /// department has no sub-account. Otherwise it returns the DTO from the platform call, with
        /// Response and StatusCode rewritten after the database write: OK when both steps succeed,
        /// PartialContent when the platform call succeeded but the local write failed. A non-OK
        /// platform status comes back without any local write.
        /// </summary>
        public ApiAppDto<CanvasCourseCreate> CreateFactory(CanvasApiDto<CanvasCourseCreate> canvasApiDto)
        {
            ApiAppDto<CanvasCourseCreate> apiAppDto = canvasApiAppFactory.GetCanvasApiObj(canvasApiDto);
            // The request entity; its cleaned SIS id and, on the update route, the existing course
            // id are written onto it before the JSON payloads are built from it.
            CanvasCourseCreate CanvasApiDto = (CanvasCourseCreate)canvasApiDto.TEntity;
            if (apiAppDto.StatusCode == System.Net.HttpStatusCode.OK)
            {
                // The sub-account is found by tenant and the request's escWorksDepartmentId, using
                // the connection settings from the factory's token DTO.
                CanvasSubAccount CanvasSubAccount = canvasSubAccountDbService.GetCanvasSubAccountsByDepartmentId
                    (apiAppDto.CanvasApiTokenDto.TenantId, CanvasApiDto.escWorksDepartmentId, apiAppDto.CanvasApiTokenDto.ConnectionConfiguration);

                if (CanvasSubAccount == null)
                {
                    apiAppDto.Response = "Error, Canvas Sub Account is null in Canvas Api Database.";
                    apiAppDto.StatusCode = HttpStatusCode.BadRequest;
                    return apiAppDto;
                }

                // Single quotes are stripped before both the lookup and the payloads, so the SIS
                // id that is searched, sent and stored is the same; for example AB'101 becomes
                // AB101. A null sis_course_id throws here.
                CanvasApiDto.sis_course_id = CanvasApiDto.sis_course_id.Replace("'", "");

                // A stored row for this tenant and SIS id selects the update route; null falls
                // through to the create route below.
                CanvasCourse canvasCourse = canvasCourseDbService.GetCanvasCoursesByCanvasSisId
                    (apiAppDto.CanvasApiTokenDto.TenantId, CanvasApiDto.sis_course_id, apiAppDto.CanvasApiTokenDto.ConnectionConfiguration);

                if (canvasCourse != null)
                {
                    // exists = true and Continue mark the request as an update of a known course;
                    // the outcome is read from the DTO that apiAppLogic.Create returns.
                    apiAppDto.exists = true;
                    apiAppDto.Response = "";
                    apiAppDto.StatusCode = HttpStatusCode.Continue;
                    // canvasCourseID must be set before CourseUpdate runs, because that payload
                    // copies it into the course id.
                    CanvasApiDto.canvasCourseID = canvasCourse.CanvasCoursesId;
                    apiAppDto.api = $"api/v1/courses/{canvasCourse.CanvasCoursesId}";
                    apiAppDto.jsonData = CourseUpdate(CanvasApiDto);

                    ApiAppDto<CanvasCourseCreate> apiAppDtoCreate = apiAppLogic.Create(apiAppDto);

                    // A local write happens only when the platform result is OK and it returned a
                    // course; otherwise the platform's DTO is returned as it is.
                    if (apiAppDtoCreate.StatusCode == System.Net.HttpStatusCode.OK)
                    {
                        if (apiAppDtoCreate != null)
                        {
                            if (apiAppDtoCreate.TReturnEntity != null)
                            {
                                CanvasCourseCreate CanvasCourseCreate = apiAppDtoCreate.TReturnEntity;

                                // The row is built from the platform's reply rather than the
                                // request, except FinalGradeCutOffDate, which comes from the
                                // request entity. escWorksSessionId also takes the SIS id, both
                                // dates use local DateTime.Now, and Status is 1.
                                CanvasCourse CanvasCourse = new CanvasCourse()
                                {
                                    CanvasCoursesId = CanvasCourseCreate.id,
                                    CanvasSisId = CanvasCourseCreate.sis_course_id,
                                    escWorksSessionId = CanvasCourseCreate.sis_course_id,
                                    TenantId = apiAppDtoCreate.CanvasApiTokenDto.TenantId,
                                    CreatedDate = DateTime.Now,
                                    ModifiedDate = DateTime.Now,
                                    ModifiedBy = canvasApiDto.escWorksUserSid,
                                    CreatedBy = canvasApiDto.escWorksUserSid,
                                    Status = 1,
                                    StartDate = CanvasCourseCreate.start_at,
                                    EndDate = CanvasCourseCreate.end_at,
                                    FinalGradeCutOffDate = CanvasApiDto.FinalGradeCutOffDate
                                };

                                // Save reports success as a bool; false leaves the course changed
                                // on the platform but not locally, which is reported as
                                // PartialContent. The success text is the same as on the create
                                // route.
                                if (!canvasCourseDbService.Save(CanvasCourse, apiAppDtoCreate.ConnectionConfiguration))
                                {
                                    apiAppDtoCreate.Response = "Error in adding course to Canvas Api Database.";
                                    apiAppDtoCreate.StatusCode = System.Net.HttpStatusCode.PartialContent;
                                }
                                else
                                {
                                    apiAppDtoCreate.Response = "Course created in Canvas and Canvas Api Database.";
                                    apiAppDtoCreate.StatusCode = System.Net.HttpStatusCode.OK;
                                }
                            }
                        }
                    }
                    // The update path returns the update result with its response text and status;
                    // no instructor enrollment is done.
                    return apiAppDtoCreate;
                }

                // Create route: exists is false and the course is posted under the department's
                // sub-account, so sub-account 42 gives api/v1/accounts/42/courses.
                apiAppDto.exists = false;
                apiAppDto.api = "api/v1/accounts/" + CanvasSubAccount.CanvasSubAccountId + "/courses";
                apiAppDto.jsonData = Course(CanvasApiDto);


                ApiAppDto<CanvasCourseCreate> apiAppDtoIngest = apiAppLogic.Create(apiAppDto);

                // A non-OK send returns at once, with no local row and no enrollment.
                if (apiAppDtoIngest.StatusCode == HttpStatusCode.OK)
                {
                    if (apiAppDtoIngest != null)
                    {
                        if (apiAppDtoIngest.TReturnEntity != null)
                        {
                            CanvasCourseCreate CanvasCourseCreate = apiAppDtoIngest.TReturnEntity;

                            CanvasCourse CanvasCourse = new CanvasCourse()
                            {
                                CanvasCoursesId = CanvasCourseCreate.id,
                                CanvasSisId = CanvasCourseCreate.sis_course_id,
                                escWorksSessionId = CanvasCourseCreate.sis_course_id,
                                TenantId = apiAppDtoIngest.CanvasApiTokenDto.TenantId,
                                CreatedDate = DateTime.Now,
                                ModifiedDate = DateTime.Now,
                                ModifiedBy = canvasApiDto.escWorksUserSid,
                                CreatedBy = canvasApiDto.escWorksUserSid,
                                Status = 1,
                                StartDate = CanvasCourseCreate.start_at,
                                EndDate = CanvasCourseCreate.end_at,
                                FinalGradeCutOffDate = CanvasApiDto.FinalGradeCutOffDate
                            };

                            // Add signals failure with -1; any other value counts as success.
                            if (canvasCourseDbService.Add(CanvasCourse, apiAppDtoIngest.ConnectionConfiguration) == -1)
                            {
                                apiAppDtoIngest.Response = "Error in adding course to Canvas Api Database.";
                                apiAppDtoIngest.StatusCode = HttpStatusCode.PartialContent;
                            }
                            else
                            {
                                apiAppDtoIngest.Response = "Course created in Canvas and Canvas Api Database.";
                                apiAppDtoIngest.StatusCode = HttpStatusCode.OK;
                            }
                        }

                        // Adding the Isntructor to the course.
                        apiAppDtoIngest.TEntity = canvasApiDto.TEntity;
                        // The request entity replaces TEntity so enrollment can read the teacher's
                        // details; it runs only when the platform returned the new course.
                        if (apiAppDtoIngest.TReturnEntity != null)
                            EnrollInstructorInCourse(apiAppDtoIngest);

                        // The enrollment outcome is never read back. The returned status and
                        // Response reflect only the course send and the local Add, and enrollment
                        // still runs after a PartialContent.
                        return apiAppDtoIngest;
                    }
                }
                else
                {
                    return apiAppDtoIngest;
                }
            }
            else
            {
                return apiAppDto;
            }

            return null;
        }

        /// <summary>
        /// Builds the create payload as JSON with a course object and a top-level enroll_me,
        /// serialized by Newtonsoft from the property names. course_code joins the request's code
        /// and name with a hyphen, so MATH1 and Algebra give MATH1-Algebra. Unlike CourseUpdate, it
        /// does not set id.
        /// </summary>
        public string Course(CanvasCourseCreate _canvasCourseCreate)
        {
            return JsonConvert.SerializeObject(new
            {
                course = new CanvasCourseCreate()
                {
                    name = _canvasCourseCreate.name,
                    course_code = _canvasCourseCreate.course_code + "-" + _canvasCourseCreate.name,
                    license = _canvasCourseCreate.license,
                    is_public = _canvasCourseCreate.is_public,
                    workflow_state = _canvasCourseCreate.workflow_state,
                    default_view = _canvasCourseCreate.default_view,
                    sis_course_id = _canvasCourseCreate.sis_course_id,
                    start_at = _canvasCourseCreate.start_at,
                    end_at = _canvasCourseCreate.end_at,
                    FinalGradeCutOffDate = _canvasCourseCreate.FinalGradeCutOffDate
                },
                enroll_me = _canvasCourseCreate.enroll_me
            });
        }

        /// <summary>
        /// Same payload as Course plus id, taken from canvasCourseID, which CreateFactory fills
        /// from the stored course before calling this method.
        /// </summary>
        public string CourseUpdate(CanvasCourseCreate _canvasCourseCreate)
        {
            return JsonConvert.SerializeObject(new
            {
                course = new CanvasCourseCreate()
                {
                    name = _canvasCourseCreate.name,
                    course_code = _canvasCourseCreate.course_code + "-" + _canvasCourseCreate.name,
                    license = _canvasCourseCreate.license,
                    is_public = _canvasCourseCreate.is_public,
                    workflow_state = _canvasCourseCreate.workflow_state,
                    default_view = _canvasCourseCreate.default_view,
                    sis_course_id = _canvasCourseCreate.sis_course_id,
                    start_at = _canvasCourseCreate.start_at,
                    end_at = _canvasCourseCreate.end_at,
                    id = _canvasCourseCreate.canvasCourseID,
                    FinalGradeCutOffDate = _canvasCourseCreate.FinalGradeCutOffDate
                },
                enroll_me = _canvasCourseCreate.enroll_me
            });
        }

        /// <summary>
        /// Expects TEntity to hold the original CanvasCourseCreate request, which CreateFactory
        /// sets just before the call, and TReturnEntity to hold the new course. A null
        /// TeacherEnrollment on the request throws here. Returns the same DTO it received.
        /// </summary>
        private ApiAppDto<CanvasCourseCreate> EnrollInstructorInCourse(ApiAppDto<CanvasCourseCreate> apiAppDto)
        {

            // Add the Isntructor to the course.
            CanvasCourseCreate canvasApiDto = (CanvasCourseCreate)apiAppDto.TEntity;
            CanvasCourseCreate CanvasCourseCreate = apiAppDto.TReturnEntity;

            // A TeacherEnrollment for the new course, active and with notify set to the string
            // true. The teacher's sis_user_id fills both user_id and escWorksEnrollmentUserSid,
            // and id is -1.
            CanvasEnrollmentCreate CanvasEnrollmentCreate = new CanvasEnrollmentCreate()
            {
                course_id = CanvasCourseCreate.id.ToString(),
                email = canvasApiDto.TeacherEnrollment.email,
                name = canvasApiDto.TeacherEnrollment.name,
                notify = "true",
                enrollment_state = "active",
                sis_course_id = CanvasCourseCreate.sis_course_id,
                escWorksEnrollmentUserSid = canvasApiDto.TeacherEnrollment.sis_user_id,
                sortable_name = canvasApiDto.TeacherEnrollment.sortable_name,
                type = "TeacherEnrollment",
                id = -1,
                user_id = canvasApiDto.TeacherEnrollment.sis_user_id
            };

            // The enrollment request reuses the course call's base URL, environment, customer id
            // and user sid, so it goes out with the same connection settings.
            CanvasApiDto<CanvasEnrollmentCreate> _CanvasApiDto = new CanvasApiDto<CanvasEnrollmentCreate>()
            {
                BaseUrl = apiAppDto.CanvasApiTokenDto.BaseUrl,
                Environment = apiAppDto.ConnectionConfiguration.Environment,
                CustomerId = apiAppDto.ConnectionConfiguration.CustomerId,
                escWorksUserSid = apiAppDto.CanvasApiTokenDto.escWorksUserSid,
                TEntity = CanvasEnrollmentCreate
            };

            // The enrollment result is discarded.
            canvasEnrollmentAppLogic.EnrollFactory(_CanvasApiDto);

            return apiAppDto;
        }
    }
}

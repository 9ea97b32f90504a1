/*
 * Enrolls a person in a Canvas course and imports Canvas grades into the local database.
 * EnrollFactory first resolves the local course by its SIS course id. It then gets the Canvas user
 * id from the local user table, else from an email search against Canvas, else by creating the
 * account through ICanvasUserAppLogic. Only then does it post the enrollment JSON built by
 * CourseEnrollment and record the enrollment locally. ImportAttendenceFactory saves a snapshot row
 * for each active enrollment course, then reads each course's enrollments from Canvas and stores a
 * grade row for each enrollment that carries grades. Both methods return the factory's DTO
 * unchanged when its status is not OK.
 */
using EntityModels;
using Business.Handler.ApiHandler;
using Business.DbService;
using Newtonsoft.Json;
using System;
using Utilities;
using System.Net;
using System.Collections.Generic;
using System.Linq;

namespace Business.ApplicationService
{
    /// <summary>
    /// Keeps separate enrollment-typed and attendance-typed API logic and factory instances, since
    /// ApiAppDto and CanvasApiDto are generic over the entity. EnrollFactory uses the first pair
    /// and ImportAttendenceFactory the second, and both share the database services and the logger.
    /// </summary>
    public class CanvasEnrollmentAppLogic : ICanvasEnrollmentAppLogic
    {
        private readonly ICanvasApiAppLogic<CanvasEnrollmentCreate> apiAppLogic;
        private readonly ICanvasApiAppFactory<CanvasEnrollmentCreate> canvasApiAppFactory;
        private readonly ICanvasCourseDbService canvasCourseDbService;
        private readonly ICanvasActiveEnrollmentCourseDbService canvasActiveEnrollmentCourseDbService;
        private readonly ICanvasGradeDbService canvasGradeDbService;
        private readonly IUserDbService canvasUserDbService;
        private readonly ICanvasEnrollmentDbService canvasEnrollmentDbService;
        private readonly ICanvasUserAppLogic canvasUserAppLogic;

        private readonly ICanvasApiAppLogic<CanvasApiImportAttendence> apiAttendenceAppLogic;
        private readonly ICanvasApiAppFactory<CanvasApiImportAttendence> canvasApiAttendenceAppFactory;

        private readonly ILoggerDbService _logger;

        public CanvasEnrollmentAppLogic(ICanvasApiAppLogic<CanvasEnrollmentCreate> IApiAppLogic,
            ICanvasApiAppFactory<CanvasEnrollmentCreate> ICanvasApiAppFactory,
            ICanvasCourseDbService ICanvasCourseDbService,
            IUserDbService IUserDbService,
            ICanvasEnrollmentDbService ICanvasEnrollmentDbService,
            ICanvasUserAppLogic ICanvasUserAppLogic,
            ICanvasApiAppLogic<CanvasApiImportAttendence> IApiAttendenceAppLogic,          
            ICanvasApiAppFactory<CanvasApiImportAttendence> ICanvasApiAttendenceAppFactory,
            ICanvasActiveEnrollmentCourseDbService ICanvasActiveEnrollmentCourseDbService,
            ICanvasGradeDbService ICanvasGradeDbService,
            ILoggerDbService ILoggerDbService
            )
        {
            apiAppLogic = IApiAppLogic;
            canvasApiAppFactory = ICanvasApiAppFactory;
            canvasCourseDbService = ICanvasCourseDbService;
            canvasUserDbService = IUserDbService;
            canvasEnrollmentDbService = ICanvasEnrollmentDbService;
            canvasUserAppLogic = ICanvasUserAppLogic;

            apiAttendenceAppLogic = IApiAttendenceAppLogic;
            canvasApiAttendenceAppFactory = ICanvasApiAttendenceAppFactory;
            _logger = ILoggerDbService;
            canvasActiveEnrollmentCourseDbService = ICanvasActiveEnrollmentCourseDbService;
            canvasGradeDbService = ICanvasGradeDbService;
        }

        /// <summary>
        /// Returns the DTO from apiAppLogic.Create on success. Its StatusCode is OK when the local
        /// save succeeds and PartialContent when Canvas accepted the enrollment but the database
        /// insert returned -1. Early exits return BadRequest for a course unknown locally and
        /// ExpectationFailed when account creation fails.
        /// </summary>
        public ApiAppDto<CanvasEnrollmentCreate> EnrollFactory(CanvasApiDto<CanvasEnrollmentCreate> canvasApiDto)
        {
            // ApiHandler is created per call and is used here only for the email search against
            // Canvas.
            ApiHandler apiHandler = new ApiHandler();
            // The factory resolves tenant, token and connection configuration from the request,
            // and every later call reads them from canvasApiObj, so its status is checked before
            // anything else.
            ApiAppDto<CanvasEnrollmentCreate> canvasApiObj = canvasApiAppFactory.GetCanvasApiObj(canvasApiDto);
            // canvasEnrollment is the caller's own entity and is changed in place: course_id and
            // user_id are filled in below before it is serialized.
            CanvasEnrollmentCreate canvasEnrollment = canvasApiDto.TEntity;

            if (canvasApiObj.StatusCode.Equals(HttpStatusCode.OK))
            {
                // The course lookup is scoped by tenant as well as by the SIS course id from the
                // request.
                CanvasCourse canvasCourse = canvasCourseDbService.GetCanvasCoursesByCanvasSisId(canvasApiObj.CanvasApiTokenDto.TenantId, canvasEnrollment.sis_course_id, canvasApiObj.ConnectionConfiguration);
               
                if (canvasCourse != null)
                {
                    // The enrollment path below needs the local course, so a missing course
                    // returns an error status before any user lookup or account creation.
                    canvasEnrollment.course_id = canvasCourse.CanvasCoursesId.ToString();
                }
                else
                {
                    canvasApiObj.Response = "Error, Canvas Course is null in Canvas Api Database.";
                    canvasApiObj.StatusCode = HttpStatusCode.BadRequest;
                    return canvasApiObj;
                }
               
                // The user is matched on the enrollee's SID, not on the caller's telreLiaUserSid
                // carried by canvasApiDto.
                CanvasUser canvasUser = canvasUserDbService.FindUserBytelreLiaUserSid(canvasEnrollment.telreLiaEnrollmentUserSid, canvasApiObj.CanvasApiTokenDto.ConnectionConfiguration);
                // This entry records that the lookup ran, before its result is known; a second
                // entry follows only when a local user is found.
                Logger _Logger = new Logger { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, LoggerGroupId = 1, LoggerTypeId = 1, Action = "CanvasEnrollmentApplogic.Enroll", Source = "CanvasEnrollmentApplogic", Message = "telreLiaEnrollmentUserSid = " + canvasEnrollment.telreLiaEnrollmentUserSid + " FindUserBytelreLiaUserSid from database", Status = 1, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, CreatedBy = canvasApiDto.telreLiaUserSid, ModifiedBy = canvasApiDto.telreLiaUserSid };
                _logger.Log(_Logger, canvasApiObj.ConnectionConfiguration);

                if (canvasUser != null)
                {
                    
                    // A local match supplies the Canvas user id directly, so no Canvas request is
                    // made for the user in this branch.
                    canvasEnrollment.user_id = canvasUser.CanvasUsersId.ToString();
                    _Logger = new Logger { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, LoggerGroupId = 1, LoggerTypeId = 1, Action = "CanvasEnrollmentApplogic.Enroll", Source = "CanvasEnrollmentApplogic", Message = "User= " + canvasUser.CanvasUsersId.ToString() + "from database", Status = 1, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, CreatedBy = canvasApiDto.telreLiaUserSid, ModifiedBy = canvasApiDto.telreLiaUserSid };
                    _logger.Log(_Logger, canvasApiObj.ConnectionConfiguration);
                }
                else
                {
                    var apiUser = "api/v1/accounts/self/users";
                    // Searches Canvas users by email. The address is escaped because it travels in
                    // the query string, so a plus sign, for example, is sent as %2B.
                    var response = apiHandler.GetApiData(canvasApiObj.CanvasApiTokenDto.CanvasUserAccessToken.sub_domain, apiUser, canvasApiObj.CanvasApiTokenDto.CanvasUserAccessToken.access_token, "search_term=" + Uri.EscapeDataString(canvasEnrollment.email));
                    // The text checks treat an empty body, the handler's [{"err":...}] failure body,
                    // or a body without "id" as "no match". That sends the flow to account creation,
                    // including when the search itself failed.
                    if (response != "" && response != null && !response.StartsWith("[{\"err\":") && response.IndexOf("id") != -1)
                    {
                        // When several accounts match the email, only the first one is used for
                        // the log entry, the local record and user_id.
                        var apiCanvasUser = JsonConvert.DeserializeObject<List<CanvasApiUser>>(response);
                        if (apiCanvasUser != null && apiCanvasUser.Count != 0)
                        {
                            _Logger = new Logger { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, LoggerGroupId = 1, LoggerTypeId = 1, Action = "CanvasEnrollmentApplogic.Enroll", Source = "CanvasEnrollmentApplogic", Message = "User= " + apiCanvasUser.FirstOrDefault().id.ToString() + "from CanvasApi", Status = 1, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, CreatedBy = canvasApiDto.telreLiaUserSid, ModifiedBy = canvasApiDto.telreLiaUserSid };
                            _logger.Log(_Logger, canvasApiObj.ConnectionConfiguration);
                            
                            // The found account is stored locally, so a later enrollment for the
                            // same SID takes the database branch above.
                            canvasUser = new CanvasUser { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, CanvasUsersId = apiCanvasUser.FirstOrDefault().id, telreLiaUserSid = canvasEnrollment.telreLiaEnrollmentUserSid, email = canvasEnrollment.email, CreatedBy = canvasApiDto.telreLiaUserSid, ModifiedBy = canvasApiDto.telreLiaUserSid, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, Status = 1 };
                            canvasEnrollment.user_id = apiCanvasUser.FirstOrDefault().id.ToString();
                            canvasUserDbService.Add(canvasUser, canvasApiObj.ConnectionConfiguration);
                        }
                    }
                    else
                    {
                        // A new account uses the email as its login (unique_id) and the enrollee's
                        // SID as sis_user_id, with force_self_registration set to true.
                        CanvasUserCreate canvasUserCreate = new CanvasUserCreate { name = canvasEnrollment.name, sortable_name = canvasEnrollment.sortable_name, email = canvasEnrollment.email, unique_id = canvasEnrollment.email, sis_user_id = canvasEnrollment.telreLiaEnrollmentUserSid, force_self_registration = true };
                        // The creation request is built from the configuration and base URL
                        // already resolved here, so user creation targets the same environment and
                        // customer. Its telreLiaUserSid comes from the token, not from the
                        // enrollment request.
                        CanvasApiDto<CanvasUserCreate> canvasApiDtoUserCreate = new CanvasApiDto<CanvasUserCreate> { Environment = canvasApiObj.ConnectionConfiguration.Environment, CustomerId = canvasApiObj.ConnectionConfiguration.CustomerId, BaseUrl = canvasApiObj.CanvasApiTokenDto.BaseUrl, telreLiaUserSid = canvasApiObj.CanvasApiTokenDto.telreLiaUserSid, TEntity = canvasUserCreate};

                        var apiCanvasUserCreate = canvasUserAppLogic.CreateFactory(canvasApiDtoUserCreate);
                        if (apiCanvasUserCreate != null && apiCanvasUserCreate.StatusCode == HttpStatusCode.OK)
                        {
                            
                            canvasEnrollment.user_id = apiCanvasUserCreate.TReturnEntity.id.ToString();
                            canvasUserCreate = apiCanvasUserCreate.TReturnEntity;
                            // Id is set to the new Canvas id here, and the enrollment row below
                            // reads canvasUser.Id as CanvasUserId.
                            canvasUser = new CanvasUser { Id = canvasUserCreate.id, telreLiaUserSid = canvasEnrollment.telreLiaEnrollmentUserSid, email = canvasEnrollment.email };
                        }
                        else
                        {
                            // A null or non-OK result from user creation stops the enrollment
                            // before any enrollment request reaches Canvas.
                            canvasApiObj.Response = "Error in creating user in Canvas.";
                            canvasApiObj.StatusCode = HttpStatusCode.ExpectationFailed;
                            return canvasApiObj;
                        }
                    }
                }
                // The path uses the local course's Canvas id, not the SIS course id from the
                // request.
                canvasApiObj.api = "api/v1/courses//" + canvasCourse.CanvasCoursesId.ToString() + "/enrollments";
                // Only the fields copied by CourseEnrollment go into the body; the course_id set
                // above is not among them and reaches Canvas through the path instead.
                canvasApiObj.jsonData = CourseEnrollment(canvasEnrollment);

                // The OK check that follows decides whether a local enrollment row is written at
                // all.
                ApiAppDto<CanvasEnrollmentCreate> apiAppDto = apiAppLogic.Create(canvasApiObj);
                if (apiAppDto.StatusCode == HttpStatusCode.OK)
                {
                    if (apiAppDto != null)
                    {
                        if (apiAppDto.TReturnEntity != null)
                        {
                            CanvasEnrollmentCreate canvasEnrollmentT = apiAppDto.TReturnEntity;
                            // The local row copies the SIS id, session id and date window (start,
                            // end and final grade cut-off) from the course, and stamps both audit
                            // fields with the caller's SID.
                            CanvasEnrollment canvasEnrollmentDbCreate = new CanvasEnrollment { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, CanvasEnrollmentId = canvasEnrollmentT.id, CanvasUserId = canvasUser.Id, telreLiaUserSid = canvasUser.telreLiaUserSid, email = canvasUser.email, CanvasCoursesId = canvasCourse.CanvasCoursesId, CanvasSisId = canvasCourse.CanvasSisId, telreLiaSessionId = canvasCourse.telreLiaSessionId, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, ModifiedBy = canvasApiDto.telreLiaUserSid, CreatedBy = canvasApiDto.telreLiaUserSid, Status = 1, StartDate = canvasCourse.StartDate, EndDate = canvasCourse.EndDate, FinalGradeCutOffDate = canvasCourse.FinalGradeCutOffDate };
                            // Add returning -1 marks a failed insert. The Canvas enrollment
                            // already exists at that point, so the result is PartialContent rather
                            // than an error.
                            if (canvasEnrollmentDbService.Add(canvasEnrollmentDbCreate, apiAppDto.ConnectionConfiguration) == -1)
                            {
                                apiAppDto.Response = "Error in adding Course Enrollment to Canvas Api Database.";
                                apiAppDto.StatusCode = HttpStatusCode.PartialContent;
                            }
                            else
                            {
                                apiAppDto.Response = "Course Enrollment completed in Canvas and Canvas Api Database.";
                                apiAppDto.StatusCode = HttpStatusCode.OK;
                            }

                        }
                        // When TReturnEntity is null, the DTO goes back with Create's own OK
                        // status and response, and no local row is written.
                        return apiAppDto;
                    }
                }
                else
                {
                    // A non-OK Create result is passed back unchanged, with no local row written.
                    return apiAppDto;
                }


            }
            else
            {
                // A non-OK factory result is returned before any database or Canvas call is made.
                return canvasApiObj;
            }
            return null;

        }

        /// <summary>
        /// Serializes a fresh entity holding just user_id, type, enrollment_state, notify and
        /// sis_course_id, with every other property left at its default. The result is wrapped
        /// under an enrollment key, e.g. {"enrollment":{"user_id":"42",...}}.
        /// </summary>
        public string CourseEnrollment(CanvasEnrollmentCreate _CanvasEnrollmentCreate)
        {
            CanvasEnrollmentCreate canvasEnrollmentCreate = new CanvasEnrollmentCreate
            {
                user_id = _CanvasEnrollmentCreate.user_id,
                type = _CanvasEnrollmentCreate.type,
                enrollment_state = _CanvasEnrollmentCreate.enrollment_state,
                notify = _CanvasEnrollmentCreate.notify,
                sis_course_id = _CanvasEnrollmentCreate.sis_course_id
            };
            string jsonString = JsonConvert.SerializeObject(new { enrollment = canvasEnrollmentCreate });
            return jsonString;
        }

        /// <summary>
        /// On a non-OK factory status it returns that DTO. Otherwise it writes the snapshot rows,
        /// imports the grades, fetches the requested course's enrollments and then returns null.
        /// </summary>
        public ApiAppDto<CanvasApiImportAttendence> ImportAttendenceFactory(CanvasApiDto<CanvasApiImportAttendence> canvasApiDto)
        {
            ApiHandler apiHandler = new ApiHandler();
            ApiAppDto<CanvasApiImportAttendence> canvasApiObj = canvasApiAttendenceAppFactory.GetCanvasApiObj(canvasApiDto);
            CanvasApiImportAttendence canvasApi = canvasApiDto.TEntity;
            if (canvasApiObj.StatusCode.Equals(HttpStatusCode.OK))
            {

                // The active courses are read once and drive both loops below, so the snapshot
                // rows and the grade requests cover the same courses.
                List<CanvasActiveEnrollmentDto> CourseList = canvasEnrollmentDbService.GetActiveEnrollmentCourses(canvasApiObj.CanvasApiTokenDto.TenantId, canvasApiObj.CanvasApiTokenDto.ConnectionConfiguration);

                List<CanvasActiveEnrollmentCourse> canvasActiveEnrollmentCourses = new List<CanvasActiveEnrollmentCourse>();
                // Every course is written as a snapshot row before any Canvas request is made, so
                // the snapshots exist even if a later request fails.
                foreach (var item in CourseList)
                {
                    CanvasActiveEnrollmentCourse CourseItem = new CanvasActiveEnrollmentCourse();
                    // CopyPropertiesFrom fills the row from the DTO first; the assignments after
                    // it then set tenant, run date, audit fields and status.
                    CourseItem.CopyPropertiesFrom(item);
                    CourseItem.TenantId = canvasApiObj.CanvasApiTokenDto.TenantId;
                    // RunDate, CreatedDate and ModifiedDate each call DateTime.Now separately, so
                    // they can differ by a few ticks.
                    CourseItem.RunDate = DateTime.Now;
                    CourseItem.CreatedDate = DateTime.Now;
                    CourseItem.ModifiedDate = DateTime.Now;
                    CourseItem.CreatedBy = "1111-1111-1111-1111";
                    CourseItem.ModifiedBy = "1111-1111-1111-1111";
                    CourseItem.Status = 1;
                    canvasActiveEnrollmentCourseDbService.Add(CourseItem, canvasApiObj.CanvasApiTokenDto.ConnectionConfiguration);
                    canvasActiveEnrollmentCourses.Add(CourseItem);
                }


                // One GET per course. An empty body, the handler's [{"err":...}] failure body or a
                // body without "id" skips that course silently.
                foreach (var item in CourseList)
                {

                    // canvasApiObj.api is reused for each course's path and is overwritten again
                    // after the loop.
                    canvasApiObj.api = "api/v1/courses//" + item.CanvasCoursesId.ToString() + "/enrollments";
                    var response = apiHandler.GetApiData(canvasApiObj.CanvasApiTokenDto.CanvasUserAccessToken.sub_domain, canvasApiObj.api, canvasApiObj.CanvasApiTokenDto.CanvasUserAccessToken.access_token, "");
                    if (response != "" && response != null && !response.StartsWith("[{\"err\":") && response.IndexOf("id") != -1)
                    {
                        var apiCanvasEnrollment = JsonConvert.DeserializeObject<List<CanvasApiEnrollment>>(response);
                        if (apiCanvasEnrollment != null)
                        {
                            foreach (var enrollment in apiCanvasEnrollment)
                            {
                                // Only enrollments with a grades object become grade rows. Each
                                // such enrollment gives one row, with Grade set to current_score.
                                if (enrollment.grades!=null)
                                {
                                    CanvasGrade canvasGrade = new CanvasGrade();
                                    // course_id and id are nullable here. .Value throws
                                    // InvalidOperationException when either is missing, and
                                    // nothing in this method catches it, so the rest of the import
                                    // stops.
                                    canvasGrade.CanvasCoursesId = enrollment.course_id.Value;
                                    canvasGrade.TenantId = canvasApiObj.CanvasApiTokenDto.TenantId;
                                    canvasGrade.CanvasEnrollmentId = enrollment.id.Value; 
                                    canvasGrade.CanvasUserId = enrollment.user.id;
                                    canvasGrade.telreLiaUserSid = enrollment.user.sis_user_id;
                                    canvasGrade.telreLiaSessionId = enrollment.sis_course_id;
                                    // integration_id is a string and becomes telreLiaUserId
                                    // through LongTryParseOrDefault, with 0 as the fallback.
                                    canvasGrade.telreLiaUserId = Extensions.LongTryParseOrDefault(enrollment.user.integration_id, 0);
                                    canvasGrade.Name = enrollment.user.name;
                                    canvasGrade.Email = enrollment.user.email;
                                    canvasGrade.Grade = enrollment.grades.current_score;
                                    canvasGrade.RunDate = DateTime.Now;
                                    canvasGrade.CreatedDate = DateTime.Now;
                                    canvasGrade.ModifiedDate = DateTime.Now;
                                    canvasGrade.CreatedBy = "1111-1111-1111-1111";
                                    canvasGrade.ModifiedBy = "1111-1111-1111-1111";
                                    canvasGrade.Status = 1;
                                    // The result of Add is not checked, so a failed insert does
                                    // not stop the remaining enrollments or courses.
                                    canvasGradeDbService.Add(canvasGrade, canvasApiObj.CanvasApiTokenDto.ConnectionConfiguration);

                                }
                                
                            }


                        }

                    }




                }
                // After the loop, the course named in the request entity is fetched the same way,
                // and its body is parsed as a list of CanvasApiImportAttendence.
                canvasApiObj.api = "api/v1/courses//" + canvasApi.course_id + "/enrollments";
                var apiEnrollment = apiHandler.GetApiData(canvasApiObj.CanvasApiTokenDto.CanvasUserAccessToken.sub_domain, canvasApiObj.api, canvasApiObj.CanvasApiTokenDto.CanvasUserAccessToken.access_token, "");
                if (apiEnrollment!="" && apiEnrollment!=null && !apiEnrollment.StartsWith("[{\"err\":") && apiEnrollment.IndexOf("id")!=-1)
                {
                    var apiApiCanvasApiImportAttendences = JsonConvert.DeserializeObject<List<CanvasApiImportAttendence>>(apiEnrollment);


                }




            }
            else
            {
                // A non-OK factory result is returned untouched, before any snapshot row is
                // written.
                return canvasApiObj;
            }
            // Reached after every run that passed the factory check, so callers get null instead
            // of a DTO when the import finishes.
            return null;

        }

    }
}

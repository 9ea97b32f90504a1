/*
 * Creates a Canvas user account and mirrors it in the local user table. CreateFactory resolves
 * token and configuration through the factory and posts the JSON built by user to the account's
 * users endpoint via apiAppLogic.Create. It logs the outcome and, on success with a returned
 * entity, stores a CanvasUser row. A database insert returning -1 turns the status into
 * PartialContent. A non-OK Create is logged and returned, and any exception is logged and reported
 * as InternalServerError. CanvasEnrollmentAppLogic calls this class through ICanvasUserAppLogic
 * when no existing account matches.
 */
using EntityModels;
using Business.Handler.ApiHandler;
using Business.DbService;
using Newtonsoft.Json;
using System;
using Utilities;
using System.Net;

namespace Business.ApplicationService
{
    public class CanvasUserAppLogic : ICanvasUserAppLogic
    {
        private readonly ICanvasApiAppLogic<CanvasUserCreate> apiAppLogic;
        private readonly ICanvasApiAppFactory<CanvasUserCreate> canvasApiAppFactory;
        private readonly IUserDbService canvasUserDbService;
        private readonly ILoggerDbService _logger;
        public CanvasUserAppLogic( ICanvasApiAppLogic<CanvasUserCreate> IApiAppLogic,
            ICanvasApiAppFactory<CanvasUserCreate> ICanvasApiAppFactory,
            IUserDbService IUserDbService,
            ILoggerDbService ILoggerDbService
            )
        {
            apiAppLogic = IApiAppLogic;
            canvasApiAppFactory = ICanvasApiAppFactory ;
            canvasUserDbService = IUserDbService;
            _logger = ILoggerDbService;
        }

        /// <summary>
        /// Returns the factory DTO when its status is not OK, and the Create result otherwise. When
        /// anything inside the try throws, it returns canvasApiObj with InternalServerError.
        /// </summary>
        public ApiAppDto<CanvasUserCreate> CreateFactory(CanvasApiDto<CanvasUserCreate> canvasApiDto)
        {
            ApiAppDto<CanvasUserCreate> canvasApiObj = canvasApiAppFactory.GetCanvasApiObj(canvasApiDto);
            CanvasUserCreate canvasUser = canvasApiDto.TEntity;
            Logger _Logger;

            if (canvasApiObj.StatusCode.Equals(HttpStatusCode.OK))
            {
                // The path is the same string as CanvasApiEndpoints.USER_CREATE.
                canvasApiObj.api = "api/v1/accounts/self/users";
                canvasApiObj.jsonData = user(canvasUser);
                // The try covers the Canvas call, the logging and the database insert. A throw in
                // any of them yields InternalServerError, even when Canvas has already created the
                // user.
                try
                {
                    var responseApplogic = apiAppLogic.Create(canvasApiObj);
                    if (responseApplogic.StatusCode.Equals(HttpStatusCode.OK))
                    {
                        if (responseApplogic != null )
                        {
                            // The success entry is logged before TReturnEntity is checked, so it
                            // is written even when no entity came back.
                            _Logger = new Logger { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, LoggerGroupId = 1, LoggerTypeId = 1, Action = "apiAppLogic.Create", Source = "CanvasUserAppLogic", Message = "User " + canvasUser.name + "," + canvasUser.email + ", sid:" + canvasUser.sis_user_id + " created in Canvas", Status = 1, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, CreatedBy = canvasApiDto.telreLiaUserSid, ModifiedBy = canvasApiDto.telreLiaUserSid };
                            _logger.Log(_Logger, canvasApiObj.ConnectionConfiguration);
                            if (responseApplogic.TReturnEntity != null)
                            {
                                CanvasUserCreate canvasUserCreate = responseApplogic.TReturnEntity;
                                // telreLiaUserSid is the new account's own SID (canvasUser.sis_user_id),
                                // not the caller's SID on the DTO, which is the operator's.
                                CanvasUser canvasUserDbCreate = new CanvasUser { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, CanvasUsersId = canvasUserCreate.id, telreLiaUserSid = canvasUser.sis_user_id, email = canvasUser.email, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, ModifiedBy = canvasApiDto.telreLiaUserSid, CreatedBy = canvasApiDto.telreLiaUserSid, Status = 1 };
                                // -1 from Add means the insert failed while the Canvas account
                                // exists, so the result is PartialContent rather than an error.
                                if (canvasUserDbService.Add(canvasUserDbCreate, responseApplogic.ConnectionConfiguration) == -1)
                                {
                                    responseApplogic.Response = "Error in adding User to Canvas Api Database.";
                                    responseApplogic.StatusCode = HttpStatusCode.PartialContent;
                                }
                                else
                                {
                                    responseApplogic.Response = "User created in Canvas and Canvas Api Database.";
                                    responseApplogic.StatusCode = HttpStatusCode.OK;
                                }

                            }
                            // A null TReturnEntity returns Create's OK status and response, and no
                            // local row is written.
                            return responseApplogic;
                        }
                    }
                    else
                    {
                        // Failure entries use "1" as the audit user instead of the caller's SID,
                        // and they include Create's status and response text.
                        _Logger = new Logger { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, LoggerGroupId = 1, LoggerTypeId = 1, Action = "apiAppLogic.Create", Source = "CanvasUserAppLogic", Message = responseApplogic.StatusCode.ToString() + " - " + responseApplogic.Response + " for user " + canvasUser.name + "," + canvasUser.email + ", sid:" + canvasUser.sis_user_id, Status = 1, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, CreatedBy = "1", ModifiedBy = "1" };
                        _logger.Log(_Logger, canvasApiObj.ConnectionConfiguration);
                        return responseApplogic;
                    }



                }
                catch(Exception e)
                {
                    _Logger = new Logger { TenantId = canvasApiObj.CanvasApiTokenDto.TenantId, LoggerGroupId = 1, LoggerTypeId = 1, Action = "apiAppLogic.Create", Source = "CanvasUserAppLogic", Message = "Error in creating user " + canvasUser.name + "," + canvasUser.email + ", sid:" + canvasUser.sis_user_id + "  in Canvas - "+e.Message, Status = 1, CreatedDate = DateTime.Now, ModifiedDate = DateTime.Now, CreatedBy = "1", ModifiedBy = "1" };
                    _logger.Log(_Logger, canvasApiObj.ConnectionConfiguration);

                    // Only the exception message goes back to the caller; the stack trace is not
                    // kept.
                    canvasApiObj.Response = "Error - "+e.Message;
                    canvasApiObj.StatusCode = HttpStatusCode.InternalServerError;
                    return canvasApiObj;
                }

            }
            else
            {
                return canvasApiObj;
            }
            return null;
        }

        /// <summary>
        /// Builds {"user":{name, sortable_name, email}, "pseudonym":{unique_id, sis_user_id,
        /// force_self_registration, send_confirmation, authentication_provider_id}} from the input.
        /// The other user fields stay at their defaults.
        /// </summary>
        public string user(CanvasUserCreate _canvasUserCreate)
        {
                CanvasUserCreate canvasUserCreate = new CanvasUserCreate();
                canvasUserCreate.name = _canvasUserCreate.name;
                canvasUserCreate.sortable_name = _canvasUserCreate.sortable_name;
                canvasUserCreate.email = _canvasUserCreate.email;

                // authentication_provider_id is always "canvas", whatever the input holds.
                // send_confirmation is passed through as given, and EnrollFactory does not set it.
                CanvasPseudonymCreate canvasPseudonymCreate = new CanvasPseudonymCreate { unique_id = _canvasUserCreate.unique_id, sis_user_id = _canvasUserCreate.sis_user_id, force_self_registration = _canvasUserCreate.force_self_registration, send_confirmation = _canvasUserCreate.send_confirmation, authentication_provider_id = "canvas" };
                //user pseudonym
                string jsonString = JsonConvert.SerializeObject(new{user = canvasUserCreate,pseudonym= canvasPseudonymCreate});

                return jsonString;

        }
    }
}

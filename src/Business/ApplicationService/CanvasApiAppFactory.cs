/*
 * Resolves the tenant for a customer and obtains a Canvas access token for it, packaging the
 * outcome into an ApiAppDto<T> whose CanvasApiTokenDto is what CanvasApiAppLogic.Create reads. It
 * builds one ConnectionConfiguration for the CanvasApi database from the request's Environment and
 * CustomerId. That configuration is reused for logging, the tenant lookup and the token provider.
 * Obtaining the token is left to ICanvasAuthenticationProvider; this class only maps the result to
 * a status code and a response text, writing a log row for each failure after the tenant lookup.
 */
using Business.DbService;
using EntityModels;
using System;
using System.Net;

namespace Business.ApplicationService
{
    /// <summary>
    /// Generic only over the DTO payload type; the class body never reads a T value.
    /// </summary>
    public class CanvasApiAppFactory<T> : ICanvasApiAppFactory<T>
    {
        private readonly ITenantDbService tenantDbService; 
        private readonly ICanvasAuthenticationProvider canvasAuthenticationProvider;
        private readonly ILoggerDbService _logger;

        public CanvasApiAppFactory(ITenantDbService ITenantDbService,
                                   ICanvasAuthenticationProvider ICanvasAuthenticationProvider,
                                   ILoggerDbService ILoggerDbService)
        {
            tenantDbService = ITenantDbService;
            canvasAuthenticationProvider = ICanvasAuthenticationProvider;
            _logger = ILoggerDbService;
        } 
        /// <summary>
        /// Outcomes: a missing tenant gives BadRequest, and an OK token gives OK with the token
        /// attached. A null token or an exception from Token gives InternalServerError. A token
        /// with any other status returns without Response or StatusCode set here.
        /// </summary>
        public ApiAppDto<T> GetCanvasApiObj(CanvasApiDto<T> canvasApiDto)
        {
            //Step 1
            //Check if the customer exists in CanvasOAuth2Configuration database
            //Step 4
            //Check if a refresh token is avaiable for the Tenant - CanvasUserAccessToken in the CanvasApi database - Applicable to upload API endpoints that depend on Access Token
            //Step 6
            //Save both Token and Refresh Token in the CanvasApi database 
            long TenantId = -1;
            ApiAppDto<T> apiAppDto = new ApiAppDto<T>();

            ConnectionConfiguration connectionConfiguration = new ConnectionConfiguration() { Environment = canvasApiDto.Environment, DbName = "CanvasApi", CustomerId = canvasApiDto.CustomerId };
            apiAppDto.ConnectionConfiguration = connectionConfiguration;

            // TenantId is still -1 here because the tenant has not been looked up yet, so this
            // entry log row never carries the real tenant.
            Logger logger = new Logger()
            {
                TenantId = TenantId,
                LoggerGroupId = 1,
                LoggerTypeId = 1,
                Action = "canvasAuthenticationProvider.Token",
                Source = "ICanvasApiAppFactory",
                Message = "Get Factory object" + DateTime.Now.ToShortDateString(),
                Status = (int)AppState.Active,
                CreatedDate = DateTime.Now,
                ModifiedDate = DateTime.Now,
                CreatedBy = "1",
                ModifiedBy = "1"
            };
            // This log call and the tenant lookup run outside the try block, so an exception from
            // either propagates to the caller instead of becoming an InternalServerError result.
            _logger.Log(logger, connectionConfiguration);

            Tenant tenant = tenantDbService.GetTenantsByCustomerId(canvasApiDto.CustomerId, connectionConfiguration);
            if (tenant != null)
                TenantId = tenant.Id;
            else
            {
                apiAppDto.Response = "Tenant is null";
                apiAppDto.StatusCode = HttpStatusCode.BadRequest;
                return apiAppDto;
            }
            // The provider reads TenantId, ConnectionConfiguration, BaseUrl and telreLiaUserSid
            // from this object.
            CanvasApiTokenDto canvasApiToken = new CanvasApiTokenDto()
            {
                ConnectionConfiguration = connectionConfiguration,
                telreLiaUserSid = canvasApiDto.telreLiaUserSid,
                TenantId = TenantId,
                BaseUrl = canvasApiDto.BaseUrl
            };
            try
            {
                CanvasApiTokenDto token = canvasAuthenticationProvider.Token(canvasApiToken);
                if (token != null)
                {
                    if (token.StatusCode == HttpStatusCode.OK)
                    {
                        // The provider returns a fresh DTO holding only the token, status and
                        // response, so the request context is copied onto it before it is
                        // attached.
                        token.ConnectionConfiguration = connectionConfiguration;
                        token.telreLiaUserSid = canvasApiDto.telreLiaUserSid;
                        token.BaseUrl = canvasApiDto.BaseUrl;
                        token.TenantId = TenantId;
                        token.telreLiaUserSid = canvasApiDto.telreLiaUserSid;
                        apiAppDto.CanvasApiTokenDto = token;
                        //Step 8
                        //Use both Token in future API requests with the CanvasApiFactory post method
                        apiAppDto.Response = "Ok";
                        apiAppDto.StatusCode = HttpStatusCode.OK;
                        return apiAppDto; 
                    }
                    else
                    {
                        logger = new Logger()
                        {
                            TenantId = TenantId,
                            LoggerGroupId = 1,
                            LoggerTypeId = 1,
                            Action = "canvasAuthenticationProvider.Token",
                            Source = "ICanvasApiAppFactory",
                            Message = "token.StatusCode is not HttpStatusCode.OK",
                            Status = (int)AppState.Active,
                            CreatedDate = DateTime.Now,
                            ModifiedDate = DateTime.Now,
                            CreatedBy = "1",
                            ModifiedBy = "1"
                        };
                        _logger.Log(logger, connectionConfiguration);
                        // Response, StatusCode and CanvasApiTokenDto are all left unset on this
                        // path.
                        return apiAppDto;
                    }
                }
                else
                {
                    logger = new Logger()
                    {
                        TenantId = TenantId,
                        LoggerGroupId = 1,
                        LoggerTypeId = 1,
                        Action = "canvasAuthenticationProvider.Token",
                        Source = "ICanvasApiAppFactory",
                        Message = "token is null",
                        Status = (int)AppState.Active,
                        CreatedDate = DateTime.Now,
                        ModifiedDate = DateTime.Now,
                        CreatedBy = "1",
                        ModifiedBy = "1"
                    };
                    _logger.Log(logger, connectionConfiguration);
                }
            }
            catch (Exception e)
            {
                // Catches whatever Token throws, including its database lookups and decryption,
                // which the provider does not catch itself.
                logger = new Logger()
                {
                    TenantId = TenantId,
                    LoggerGroupId = 1,
                    LoggerTypeId = 1,
                    Action = "GetCanvasApiObj",
                    Source = "ICanvasApiAppFactory",
                    Message = "Error in obtaining token - " + e.Message,
                    Status = (int)AppState.Active,
                    CreatedDate = DateTime.Now,
                    ModifiedDate = DateTime.Now,
                    CreatedBy = "1",
                    ModifiedBy = "1"
                };
                _logger.Log(logger, apiAppDto.ConnectionConfiguration);
                // The exception message reaches the caller in Response as well as in the log.
                apiAppDto.Response = "Error in obtaining token - " + e.Message;
                apiAppDto.StatusCode = HttpStatusCode.InternalServerError;
                return apiAppDto;
            }
            // Reached only when Token returns null, so there is no token to return.
            apiAppDto.Response = "token is null";
            apiAppDto.StatusCode = HttpStatusCode.InternalServerError;
            return apiAppDto;
        }
    }
}

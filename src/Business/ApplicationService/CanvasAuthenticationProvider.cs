/*
 * Returns a usable Canvas access token for a tenant, either from the encrypted token record in the
 * CanvasApi database or by refreshing it through AccessTokenManager. It first loads the tenant's
 * OAuth2 client configuration, then the stored token record. A record whose expires_in_time is
 * still in the future is decrypted and returned as is. Otherwise the stored refresh token and
 * client credentials are decrypted and posted as a refresh_token grant, and the new access token
 * is encrypted and written back with a fresh one-hour expiry. Only the cached and refreshed paths
 * set StatusCode to OK, and CanvasApiAppFactory treats any other result as not OK.
 */
using Business.DbService;
using EntityModels;
using System;
using System.Net;
using Utilities;

namespace Business.ApplicationService
{
    public class CanvasAuthenticationProvider : ICanvasAuthenticationProvider
    {
        private readonly ICanvasUserAccessTokenConfigurationDbService canvasUserAccessTokenConfigurationDbService;
        private readonly ICanvasOAuth2ConfigurationDbService canvasOAuth2ConfigurationDbService;
        private readonly ILoggerDbService _logger;

        public CanvasAuthenticationProvider(ICanvasUserAccessTokenConfigurationDbService ICanvasUserAccessTokenConfigurationDbService,
                                            ICanvasOAuth2ConfigurationDbService ICanvasOAuth2ConfigurationDbService,
                                            ILoggerDbService ILoggerDbService)
        {
            canvasUserAccessTokenConfigurationDbService = ICanvasUserAccessTokenConfigurationDbService; 
            canvasOAuth2ConfigurationDbService = ICanvasOAuth2ConfigurationDbService;
            _logger = ILoggerDbService; 
        }


        /// <summary>
        /// Every return hands back the new DTO built here, never the argument. Its
        /// CanvasUserAccessToken starts empty and gets sub_domain once the OAuth2 configuration is
        /// found, so failure results after that point still carry sub_domain.
        /// </summary>
        public CanvasApiTokenDto Token(CanvasApiTokenDto canvasApiToken)
        {
            CanvasApiTokenDto canvasApiTokenDto = new CanvasApiTokenDto() {CanvasUserAccessToken = new CanvasUserAccessToken()  };
             
            Logger logger = new Logger()
            {
                TenantId = canvasApiToken.TenantId,
                LoggerGroupId = 2,
                LoggerTypeId = 1,
                Action = "Step 1",
                Source = "Token",
                Message = "Check if the customer exists in CanvasOAuth2Configuration database",
                Status = (int)AppState.Active,
                CreatedDate = DateTime.Now,
                ModifiedDate = DateTime.Now,
                CreatedBy = "1",
                ModifiedBy = "1"
            };
            // Looked up by both TenantId and the connection's CustomerId; a null result ends the
            // method with only a log row.
            var canvasOAuth2Configuration = canvasOAuth2ConfigurationDbService.GetCanvasOAuth2ConfigurationsByCustomerId(canvasApiToken.TenantId, canvasApiToken.ConnectionConfiguration.CustomerId,
                                                                                                    canvasApiToken.ConnectionConfiguration);
            if (canvasOAuth2Configuration != null)
            {
                canvasApiTokenDto.CanvasUserAccessToken.sub_domain = canvasOAuth2Configuration.sub_domain;

                //Step 3
                //Check if a refresh token is avaiable for the Tenant - CanvasUserAccessToken in the CanvasApi database      
                CanvasUserAccessTokenConfiguration canvasUserAccessTokenConfiguration = canvasUserAccessTokenConfigurationDbService.GetCanvasUserAccessTokenConfigurationsByCustomerId(canvasApiToken.TenantId,
                                                                                               canvasApiToken.ConnectionConfiguration);
                if (canvasUserAccessTokenConfiguration != null)
                {

                    // The comparison is strictly greater, so a record expiring exactly now is
                    // refreshed. For example, a token refreshed at 10:00 gets expires_in_time
                    // 11:00: a call at 10:59 returns it from the database and a call at 11:00
                    // refreshes it. The cached path returns only the decrypted access token, not
                    // the refresh token.
                    if (canvasUserAccessTokenConfiguration.expires_in_time > DateTime.Now)
                    {
                        canvasApiTokenDto.StatusCode = HttpStatusCode.OK;
                        canvasApiTokenDto.CanvasUserAccessToken.access_token = AppSecurity.Decrypt(canvasUserAccessTokenConfiguration.access_token
                                                                                  , AppSecurity.GetPassPhrase());
                        return canvasApiTokenDto;
                    }

                    // The request's redirect_uri is BaseUrl and the stored redirect_uri joined
                    // with no separator added, so any slash between them has to come from one of
                    // the two values.
                    AccessTokenManager accessTokenManager = new AccessTokenManager();
                    if (canvasOAuth2Configuration != null)
                    {
                        //Step 5
                        //Get new token with Refresh using the refresh token       
                        CanvasOAuth2Request canvasOAuth2Request = new CanvasOAuth2Request()
                        {
                            client_id = AppSecurity.Decrypt(canvasOAuth2Configuration.client_id, AppSecurity.GetPassPhrase()),
                            client_secret = AppSecurity.Decrypt(canvasOAuth2Configuration.client_secret, AppSecurity.GetPassPhrase()),
                            redirect_uri = canvasApiToken.BaseUrl + canvasOAuth2Configuration.redirect_uri,
                            grant_type = "refresh_token",
                            refresh_token = AppSecurity.Decrypt(canvasUserAccessTokenConfiguration.refresh_token, AppSecurity.GetPassPhrase()),
                            sub_domain = canvasOAuth2Configuration.sub_domain
                        };
                        // The request above is built outside this try, so a failure in
                        // AppSecurity.Decrypt propagates to the caller. Only the token call and
                        // the database writes are caught here, and a caught exception falls
                        // through to the final return with no status set.
                        try
                        {
                            // Returns null without sending anything when a decrypted client id,
                            // client secret or refresh token is null, because AccessTokenManager's
                            // validateSettings check then fails.
                            CanvasUserAccessToken canvasUserAccessToken = accessTokenManager.PostCanvasOauth2Token(canvasOAuth2Request);
                            if (canvasUserAccessToken != null)
                            {
                                canvasUserAccessToken.sub_domain = canvasOAuth2Configuration.sub_domain;
                                // When the reply carries a new refresh token, a new record is
                                // built and added, and the variable then points at it, so the
                                // block below also saves that new record. When it does not, the
                                // variable still holds the record loaded earlier. That record
                                // keeps its old refresh token and gets only the new access token
                                // and expiry.
                                if (canvasUserAccessToken.refresh_token != string.Empty && canvasUserAccessToken.refresh_token != null)
                                {
                                    //Step 6
                                    //Save both Token and Refresh Token in the CanvasApi database

                                    canvasUserAccessTokenConfiguration = new CanvasUserAccessTokenConfiguration()
                                    {
                                        telreLiaUserSid = canvasApiToken.telreLiaUserSid,
                                        TenantSid = "",
                                        TenantName = "",
                                        token_type = "",
                                        expires_in = canvasUserAccessToken.expires_in,
                                        CanvasUserId = canvasUserAccessToken.user.id,
                                        last_refresh_time = DateTime.Now,
                                        expires_in_time = DateTime.Now.AddHours(1),
                                        Status = (int)AppState.Active,
                                        ModifiedDate = DateTime.Now,
                                        CreatedDate = DateTime.Now,
                                        CreatedBy = "1",
                                        ModifiedBy = "1",
                                        //Step 7
                                        access_token = AppSecurity.Encrypt(canvasUserAccessToken.access_token.ToString(), AppSecurity.GetPassPhrase()),
                                        refresh_token = AppSecurity.Encrypt(canvasUserAccessToken.refresh_token.ToString(), AppSecurity.GetPassPhrase())
                                    };
                                    canvasUserAccessTokenConfigurationDbService.Add(canvasUserAccessTokenConfiguration, canvasApiToken.ConnectionConfiguration);
                                }
                                //Step 4 - if refresh token is avaiable  
                                if (canvasUserAccessTokenConfiguration != null)
                                {
                                    canvasUserAccessTokenConfiguration.access_token = AppSecurity.Encrypt(canvasUserAccessToken.access_token.ToString(), AppSecurity.GetPassPhrase());
                                    canvasUserAccessTokenConfiguration.last_refresh_time = System.DateTime.Now;
                                    // Expiry is always one hour from now; the reply's expires_in
                                    // is stored on a newly built record but is not used to compute
                                    // expires_in_time.
                                    canvasUserAccessTokenConfiguration.expires_in_time = DateTime.Now.AddHours(1);
                                    canvasUserAccessTokenConfiguration.ModifiedDate = DateTime.Now;
                                    canvasUserAccessTokenConfiguration.ModifiedBy = "1";
                                    canvasUserAccessTokenConfigurationDbService.Save(canvasUserAccessTokenConfiguration, canvasApiToken.ConnectionConfiguration);

                                }
                                // The caller receives the API's token object with sub_domain
                                // filled in, including its unencrypted refresh token, while the
                                // database holds only encrypted copies.
                                canvasApiTokenDto.CanvasUserAccessToken = canvasUserAccessToken;
                                canvasApiTokenDto.StatusCode = HttpStatusCode.OK;
                                canvasApiTokenDto.Response = "Token refreshed successfully.";
                                return canvasApiTokenDto;
                            }
                            else
                            {
                                // A null token from the manager is only logged; execution
                                // continues to the final return, leaving StatusCode unset.
                                logger = new Logger()
                                {
                                    TenantId = canvasApiToken.TenantId,
                                    LoggerGroupId = 1,
                                    LoggerTypeId = 1,
                                    Action = "PostCanvasOauth2Token",
                                    Source = "ICanvasApiAppFactory",
                                    Message = "token from API is null",
                                    Status = (int)AppState.Active,
                                    CreatedDate = DateTime.Now,
                                    ModifiedDate = DateTime.Now,
                                    CreatedBy = "1",
                                    ModifiedBy = "1"
                                };
                                _logger.Log(logger, canvasApiToken.ConnectionConfiguration);
                            }
                        }
                        catch (Exception e)
                        {
                            logger = new Logger()
                            {
                                TenantId = canvasApiToken.TenantId,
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
                            _logger.Log(logger, canvasApiToken.ConnectionConfiguration);
                        }
                    }
                }
                else
                {
                    // Without a stored token record there is no refresh token to use, so no token
                    // is requested; the result has sub_domain but no token or status.
                    logger = new Logger
                    {
                        TenantId = canvasApiToken.TenantId,
                        LoggerGroupId = 1,
                        LoggerTypeId = 1,
                        Action = "GetCanvasUserAccessTokenConfigurationsByCustomerId",
                        Source = "ICanvasApiAppFactory",
                        Message = "canvasUserAccessTokenConfiguration is null",
                        Status = (int)AppState.Active,
                        CreatedDate = DateTime.Now,
                        ModifiedDate = DateTime.Now,
                        CreatedBy = "1",
                        ModifiedBy = "1"
                    };
                    _logger.Log(logger, canvasApiToken.ConnectionConfiguration);
                    return canvasApiTokenDto;
                }
            }
            else
            {
                // Without an OAuth2 configuration there is neither a sub_domain nor client
                // credentials, so only a log row is written.
                logger = new Logger()
                {
                    TenantId = canvasApiToken.TenantId,
                    LoggerGroupId = 1,
                    LoggerTypeId = 1,
                    Action = "GetCanvasOAuth2ConfigurationsByCustomerId",
                    Source = "ICanvasApiAppFactory",
                    Message = "canvasOAuth2Configuration is null",
                    Status = (int)AppState.Active,
                    CreatedDate = DateTime.Now,
                    ModifiedDate = DateTime.Now,
                    CreatedBy = "1",
                    ModifiedBy = "1"
                };
                _logger.Log(logger, canvasApiToken.ConnectionConfiguration);
            }
            // Shared exit for the failures that do not return earlier: no token from the refresh,
            // a caught exception, or a missing OAuth2 configuration.
            return canvasApiTokenDto;
        }


    }
}

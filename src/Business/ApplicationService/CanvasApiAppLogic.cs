/*
 * Sends a JSON payload to a Canvas API endpoint through ApiHandler.PostApiData, using the access
 * token already held in the ApiAppDto, and maps the Hashtable reply back onto the same DTO. A
 * reply whose status_code is ok and that has a raw_response is deserialized into T and marked OK.
 * Any other status_code gives ExpectationFailed with the response text.
 */
using Business.Handler.ApiHandler;
using EntityModels;
using Newtonsoft.Json;
using System;
using System.Net;
namespace Business.ApplicationService
{
    public class CanvasApiAppLogic<T> : ICanvasApiAppLogic<T>
    {
        public CanvasApiAppLogic()
        {
        }

        /// <summary>
        /// CanvasApiTokenDto and its CanvasUserAccessToken are read before any check, so both must
        /// be non-null; a null access_token returns the DTO unchanged. The exists flag is only
        /// passed on to PostApiData, and both paths below run the same steps.
        /// </summary>
        public ApiAppDto<T> Create(ApiAppDto<T> apiAppDto)
        {
            ApiHandler apiHandler = new ApiHandler();
            if (apiAppDto.CanvasApiTokenDto.CanvasUserAccessToken.access_token != null)
            {
                var _CanvasUserAccessToken = apiAppDto.CanvasApiTokenDto.CanvasUserAccessToken;
                if (apiAppDto.exists == true)
                {
                    var response = apiHandler.PostApiData(_CanvasUserAccessToken.sub_domain, apiAppDto.api, _CanvasUserAccessToken.access_token, apiAppDto.jsonData, apiAppDto.exists);
                    if (response != null)
                    {
                        // Compares exactly to lowercase ok, and a missing status_code key makes
                        // ToString throw. An ok reply without raw_response falls through and
                        // returns the DTO with its status unchanged.
                        if (response["status_code"].ToString() == "ok")
                        {
                            if (response["raw_response"] != null)
                            {
                                apiAppDto.TReturnEntity = JsonConvert.DeserializeObject<T>(Convert.ToString(response["raw_response"]));
                                apiAppDto.StatusCode = HttpStatusCode.OK;
                                apiAppDto.Response = response["response"].ToString();
                                return apiAppDto;
                            }
                        }
                        else
                        {
                            apiAppDto.StatusCode = HttpStatusCode.ExpectationFailed;
                            apiAppDto.Response = response["response"].ToString();
                        }
                    }
                    return apiAppDto;
                }
                // Reached when exists is not true; the reply is handled the same way as in the
                // branch above.
                var responseFalse = apiHandler.PostApiData(_CanvasUserAccessToken.sub_domain, apiAppDto.api, _CanvasUserAccessToken.access_token, apiAppDto.jsonData, apiAppDto.exists);
                if (responseFalse != null)
                {
                    if (responseFalse["status_code"].ToString() == "ok")
                    {
                        if (responseFalse["raw_response"] != null)
                        {
                            apiAppDto.TReturnEntity = JsonConvert.DeserializeObject<T>(Convert.ToString(responseFalse["raw_response"]));
                            apiAppDto.StatusCode = HttpStatusCode.OK;
                            apiAppDto.Response = responseFalse["response"].ToString();
                            return apiAppDto;
                        }
                    }
                    else
                    {
                        apiAppDto.StatusCode = HttpStatusCode.ExpectationFailed;
                        apiAppDto.Response = responseFalse["response"].ToString();
                    }
                }
                return apiAppDto;
            }
            else
            {
                return apiAppDto;
            }
        } 
    }
}

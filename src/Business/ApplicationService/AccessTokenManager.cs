/*
 * Wraps calls to a Canvas instance's OAuth2 token endpoint and its SIS import endpoints, using
 * HttpWebRequest and WebClient. Settings and tokens live in mutable instance fields.
 * PostCanvasOauth2Token fills client_id, client_secret, redirect_uri, code, refresh_token and
 * sub_domain from its request. PostCanvasSISImport and CheckStatus later read sub_domain,
 * account_id and access_token from the same instance, and the caller sets the last two through the
 * properties. validateSettings gates the token request and the SIS upload, so neither sends
 * anything until the client credentials and a code or refresh token are set. JSON replies become
 * either a CanvasUserAccessToken via Json.NET or a Hashtable that also holds the raw body under
 * raw_response.
 */
using EntityModels;
using Newtonsoft.Json;
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;
using Utilities;
namespace Business.ApplicationService
{
    /// <summary>
    /// Instances keep their settings between calls and never clear them, so a code or refresh_token
    /// left from an earlier call keeps validateSettings true for later calls on the same object.
    /// </summary>
    public class AccessTokenManager
    {

        private string _account_id;
        private string _client_id;
        private string _client_secret;
        private string _redirect_uri;
        private string _code;
        private string _sub_domain;
        private string _access_token;
        private string _refresh_token;
        private string _request_parameters;

        public string account_id
        {
            get { return _account_id;}
            set { _account_id = value;}
        
        }
        public string client_id
        {
            get { return _client_id; }
            set { _client_id = value;  }
        }

        public string client_secret
        {
            get { return _client_secret; }
            set { _client_secret = value; }
        }

        public string redirect_uri
        {
            get { return _redirect_uri; }
            set { _redirect_uri = value; }
        }


        public string code
        {
            get { return _code; }
            set { _code = value; }
        
        }


        public string sub_domain
        {
            get { return _sub_domain; }
            set { _sub_domain = value; }
        }

        public string access_token
        {
            get { return _access_token; }
            set { _access_token = value; }
        }

        public string refresh_token
        {
            get { return _refresh_token; }
            set { _refresh_token = value; }
        }

        public string request_parameters
        {
            get { return _request_parameters; }
            set { _request_parameters = value;  }
        }

        /// <summary>
        /// Returns true only when a code or a refresh_token is present and both client_id and
        /// client_secret are present; only null is tested. For example, refresh_token set with
        /// client_secret null gives false. Client_id and client_secret set while code and
        /// refresh_token are both null also gives false.
        /// </summary>
        private bool validateSettings()
        {
            if (code != null || refresh_token != null)
            {
                if (client_id != null && client_secret != null)
                { return true; }
            }

            return false;
        }


        /// <summary>
        /// Sends a GET to a fixed authorization URL, allowing at most four automatic redirects and
        /// using the process's default credentials. It writes the response's content length and
        /// type to the console, then reads and drops that body. It then requests the same URL again
        /// through Get and returns that second body.
        /// </summary>
        public string GetCode()
        {
            string OauthURligYourCanvasInstanceUrl = "https://canvas.example/login/oauth2/auth?client_id=YOUR_CLIENT_ID&response_type=code&redirect_uri=https://dev-www.portal.example/app/&scope=url:GET|/api/v1/accounts/:account_id/users";
            string url = OauthURligYourCanvasInstanceUrl;

            HttpWebRequest Http = (HttpWebRequest)WebRequest.Create(url);
            Http.MaximumAutomaticRedirections = 4;
            // MaximumResponseHeadersLength is counted in kilobytes, so this allows up to 4 KB of
            // response headers; longer headers make GetResponse throw.
            Http.MaximumResponseHeadersLength = 4;
            Http.Credentials = CredentialCache.DefaultCredentials;
            // Send the request and wait for response.
            using (HttpWebResponse Rsp = (HttpWebResponse)Http.GetResponse())
            {
                string allheaders_string = "";

                for (int i = 0; i < Rsp.Headers.Keys.Count; i++)
                {
                    allheaders_string = allheaders_string + "\n" + "Header Name:" + Rsp.Headers.Keys[i] + " , Value :" + Rsp.Headers[i];
                }

                Console.WriteLine("Content length is {0}", Rsp.ContentLength);
                Console.WriteLine("Content type is {0}", Rsp.ContentType);
                // Pipes the stream to a higher level stream reader with the required encoding format.
                using (StreamReader readStream = new StreamReader(Rsp.GetResponseStream(), Encoding.UTF8))
                {
                    Console.WriteLine("Response stream received.");
                    string result = readStream.ReadToEnd();
                }
            }
            return Get(OauthURligYourCanvasInstanceUrl);
        }


        /// <summary>
        /// Performs a plain GET and returns the whole body as a string, decompressing gzip or
        /// deflate replies. An error status makes GetResponse throw a WebException, which
        /// propagates to the caller.
        /// </summary>
        public string Get(string uri)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(uri);
            request.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;

            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (Stream stream = response.GetResponseStream())
            using (StreamReader reader = new StreamReader(stream))
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>
        /// Uploads a file's bytes unchanged as the POST body to the account's sis_imports endpoint,
        /// with the import type, access token and extension in the query string. It returns null
        /// without any request when validateSettings fails. The whole file is read into memory
        /// before the upload starts.
        /// </summary>
        public Hashtable PostCanvasSISImport(string filename, string extension)
        {
            if (!validateSettings()) { return null; }

            // The host comes from sub_domain and the path from account_id; a null in either just
            // leaves an empty segment in the URL string.
            string uri = "https://" + sub_domain + ".instructure.com/api/v1/accounts/" + account_id + "/sis_imports.json";

            var parameters = new NameValueCollection();
            parameters.Add("import_type", "instructure_csv");
            parameters.Add("access_token", access_token);
            parameters.Add("extension", extension);

            using (var client = new WebClient())
            {
                client.QueryString = parameters;
                client.Headers.Add("Content-Type", "application/x-www-form-urlencoded");
                byte[] arr_byte_files = File.ReadAllBytes(filename);
                byte[] responsebytes = client.UploadData(uri, "POST", arr_byte_files);
                string responsebody = Encoding.UTF8.GetString(responsebytes);

                Console.WriteLine("response: " + responsebody);
                // The cast throws InvalidCastException if the decoded JSON is anything other than
                // a Hashtable; raw_response is then added alongside the parsed keys.
                Hashtable o = returnJson(responsebody);
                o["raw_response"] = responsebody;
                return o;
            }
        }




        /// <summary>
        /// Copies the request's settings into this instance. If validateSettings then passes, it
        /// posts a url-encoded form to the sub_domain's token endpoint and deserializes the reply
        /// into CanvasUserAccessToken; otherwise it returns null without a request. The copied
        /// fields stay set after the call.
        /// </summary>
        public CanvasUserAccessToken PostCanvasOauth2Token(CanvasOAuth2Request canvasOAuth2Configuration)
        {
            client_id = canvasOAuth2Configuration.client_id;
            client_secret = canvasOAuth2Configuration.client_secret;
            redirect_uri = canvasOAuth2Configuration.redirect_uri;
            code = canvasOAuth2Configuration.code;
            refresh_token = canvasOAuth2Configuration.refresh_token;
            sub_domain = canvasOAuth2Configuration.sub_domain;

            // These values are joined without URL encoding and are only kept in request_parameters;
            // the request sends them in the url-encoded form body built below.
            request_parameters = "client_id=" + client_id + "&" +
                                    " client_secret=" + client_secret + "&" +
                                    " redirect_uri=" + redirect_uri + "&" +
                                    "grant_type=" + canvasOAuth2Configuration.grant_type;

            // The check ignores grant_type: a refresh_token grant with only code set still posts,
            // just without a refresh_token field.
            if (validateSettings())
            {
                var parameters = new NameValueCollection();
                parameters.Add("client_id", client_id);
                parameters.Add("client_secret", client_secret);
                parameters.Add("redirect_uri", redirect_uri);
                parameters.Add("grant_type", canvasOAuth2Configuration.grant_type);

                // Only these two grant types add a token field; any other grant_type posts just
                // the four common fields.
                switch (canvasOAuth2Configuration.grant_type)
                {
                    case "refresh_token":
                        // For a refresh, the token is added both to request_parameters and to the
                        // form body.
                        request_parameters = request_parameters + "&refresh_token=" + refresh_token;
                        parameters.Add("refresh_token", refresh_token);
                        break;
                    case "authorization_code":
                        // This replaces request_parameters instead of appending to it, so for an
                        // authorization code request_parameters holds only the code.
                        request_parameters = "&code=" + code;
                        parameters.Add("code", code);
                        break;
                }

                ////allow for different protocols


                ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;

                // The credentials and tokens go only in the form body, not in the URL.
                string uri = "https://" + sub_domain + ".instructure.com/login/oauth2/token";
                byte[] responsebytes;
                // The TLS 1.1 and 1.2 flags OR-ed into ServicePointManager.SecurityProtocol above
                // are process-wide and stay on for every later connection; OR keeps any protocols
                // already enabled.
                using (var client = new WebClient())
                {
                    client.Headers.Add("Content-Type", "application/x-www-form-urlencoded");
                    // UploadValues url-encodes each name/value pair into the body; an error status
                    // throws a WebException to the caller.
                    responsebytes = client.UploadValues(uri, "POST", parameters);
                }

                string responsebody = Encoding.UTF8.GetString(responsebytes);

                CanvasUserAccessToken jsonrequest = JsonConvert.DeserializeObject<CanvasUserAccessToken>(responsebody);

                return jsonrequest;
            }
            return null;
        }

        /// <summary>
        /// Overload that sends csv as the extension.
        /// </summary>
        public Hashtable PostCanvasSISImport(string filename)
        {
            return PostCanvasSISImport(filename, "csv");
        }

        /// <summary>
        /// Fetches one SIS import's status with a GET. Unlike the upload, it does not call
        /// validateSettings, so it needs only sub_domain, account_id and access_token. The token is
        /// placed both in the URL and in QueryString.
        /// </summary>
        public Hashtable CheckStatus(string sis_import_id)
        {
            string uri = "https://" + sub_domain + ".instructure.com/api/v1/accounts/" + account_id + "/sis_imports/" + sis_import_id + ".json?access_token=" + access_token;
            var parameters = new NameValueCollection();
            parameters.Add("access_token", access_token);
            using (var client = new WebClient())
            {
                client.QueryString = parameters;
                byte[] responsebytes = client.DownloadData(uri);
                string responsebody = Encoding.UTF8.GetString(responsebytes);

                Hashtable o = returnJson(responsebody);
                o["raw_response"] = responsebody;
                return o;
            }
        }

        /// <summary>
        /// Parses with the ApiHandler JSON decoder and casts the result; a null result stays null
        /// through the cast.
        /// </summary>
        private Hashtable returnJson(string s)
        {
            return (Hashtable)Business.Handler.ApiHandler.JSON.JsonDecode(s); 
        }

        /// <summary>
        /// Decodes the bytes as UTF-8 and deserializes the text as T with Json.NET.
        /// </summary>
        private T Deserialize<T>(byte[] param)
        {
            return JsonConvert.DeserializeObject<T>(Encoding.UTF8.GetString(param));
        }

    }
}

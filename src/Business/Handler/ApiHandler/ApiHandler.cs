/*
 * Exchanges data with Canvas over HTTPS. It builds URLs from a sub-domain, an API path and an
 * access token, sends GET, POST or PUT requests, and turns JSON replies into Hashtables through
 * JSON.JsonDecode. GetApiData and PostApiData take their connection values as arguments.
 * PostCanvasSISImport and CheckStatus instead read them from the instance properties, which must
 * be set first; PostApiData also overwrites them. Failures are reported differently: Get returns
 * an error string, PostApiData returns a Hashtable with status_code "error", and the SIS import
 * and status calls let exceptions propagate.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Net;
using System.Text;

namespace Business.Handler.ApiHandler
{
    public class ApiHandler
    {
        /// <summary>
        /// These are the connection settings the instance methods share. Code, client_id and
        /// client_secret are read only by validateSettings, and account_id only by the SIS import
        /// and status URLs.
        /// </summary>
        private string _api;
        private string _account_id;
        private string _client_id;
        private string _client_secret;
        private string _redirect_uri;
        private string _code;
        private string _sub_domain;
        private string _access_token;
        public string api
        {
            get
            {
                return _api;
            }
            set
            {
                _api = value;
            }
        }
        public string account_id
        {
            get
            {
                return _account_id;
            }
            set
            {
                _account_id = value;
            }
        }
        public string client_id
        {
            get
            {
                return _client_id;
            }
            set
            {
                _client_id = value;
            }
        }
        public string client_secret
        {
            get
            {
                return _client_secret;
            }
            set
            {
                _client_secret = value;
            }
        }
        public string redirect_uri
        {
            get
            {
                return _redirect_uri;
            }
            set
            {
                _redirect_uri = value;
            }
        }
        public string code
        {
            get
            {
                return _code;
            }
            set
            {
                _code = value;
            }
        }
        public string sub_domain
        {
            get
            {
                return _sub_domain;
            }
            set
            {
                _sub_domain = value;
            }
        }
        public string access_token
        {
            get
            {
                return _access_token;
            }
            set
            {
                _access_token = value;
            }
        }

        /// <summary>
        /// Guards PostCanvasSISImport and returns true only when code, client_id and client_secret
        /// are all non-null. It does not check sub_domain, account_id or access_token, even though
        /// the import request also uses them.
        /// </summary>
        private bool validateSettings()
        {
            if (code != null && client_id != null && client_secret != null)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// The parameters shadow the fields of the same names, so this method neither reads nor
        /// changes the instance settings. A non-empty keyword becomes an extra query parameter: for
        /// example, "per_page=50" makes the query end with
        /// "access_token=&lt;token&gt;&amp;per_page=50".
        /// </summary>
        public string GetApiData(string _sub_domain, string _api, string _access_token, string keyword = "")
        {
            string _apis = _api;
            string _access_tokens = _access_token;
            string _https_domains = _sub_domain;
            if (keyword != "")
                keyword = "&" + keyword;
            string _urls = "https://" + _https_domains + ".instructure.com/" + _apis + "?access_token=" + _access_tokens + keyword;
            return Get(_urls);
        }

        /// <summary>
        /// Every failure is caught and returned as a JSON array string with an "err" entry holding
        /// the message. This includes non-success HTTP statuses, which GetResponse raises as
        /// WebException. Callers must therefore inspect the returned text rather than catch
        /// exceptions.
        /// </summary>
        public string Get(string uri)
        {
            try
            {
                // SecurityProtocol is a process-wide static setting, so this also applies to every
                // request the process makes afterwards.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls |
                                                        SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(uri);
                request.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
                request.MaximumAutomaticRedirections = 4;
                // This limit is measured in kilobytes, so a response whose headers exceed about 4
                // KB fails and comes back as the err string.
                request.MaximumResponseHeadersLength = 4;
                request.Credentials = CredentialCache.DefaultCredentials;
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                {
                    using (Stream stream = response.GetResponseStream())
                    {
                        using (System.IO.StreamReader sr = new System.IO.StreamReader(stream))
                        {
                            string _data = sr.ReadToEnd();
                            response.Close();
                            stream.Close();
                            return _data;
                        }
                    }
                }
            }
            catch (Exception err)
            {
                return "[{\"err\":\"" + err.Message + "\"}]";
            }
        }
        public Hashtable PostCanvasSISImport(string filename, string extension)
        {

            // Returns null instead of throwing when the settings check fails, so callers must test
            // for null before reading the Hashtable.
            if (!validateSettings())
                return null;
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls |
                                                    SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            string uri = "https://" + sub_domain + ".instructure.com/api/v1/accounts/" + account_id + "/sis_imports.json";

            NameValueCollection outgoingQueryString = new NameValueCollection();
            // These values go in the URL query string through WebClient.QueryString, while the
            // request body is the raw bytes of the file.
            outgoingQueryString.Add("import_type", "instructure_csv");
            outgoingQueryString.Add("access_token", access_token);
            outgoingQueryString.Add("extension", extension);

            using (WebClient webClient = new WebClient())
            {
                webClient.QueryString = outgoingQueryString;
                webClient.Headers.Add("Content-Type", "application/x-www-form-urlencoded");

                // The whole file is read into memory. A missing or unreadable file throws here,
                // and this method does not catch the exception.
                byte[] reqHTML = System.IO.File.ReadAllBytes(filename);

                byte[] respHTML = webClient.UploadData(uri, "POST", reqHTML);

                string TempStr = System.Text.Encoding.UTF8.GetString(respHTML);
                Console.WriteLine("response: " + TempStr);
                // raw_response is added so callers keep the unparsed reply text alongside the
                // decoded fields.
                Hashtable jsonObj = (Hashtable)returnJson(TempStr);
                jsonObj["raw_response"] = TempStr;
                return jsonObj;
            }
        }

        public Hashtable PostApiData(string _sub_domain, string _api, string _access_token, string data, bool exist)
        {
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls |
                                                    SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;

            // Overwrites the instance settings, so a later CheckStatus or PostCanvasSISImport on
            // the same object will use these values.
            sub_domain = _sub_domain;
            api = _api;
            access_token = _access_token;
            

            // Only the access token is needed here; code and client credentials are not used.
            if (access_token != null)
            {
                string uri = "https://" + sub_domain + ".instructure.com/" + api + "?access_token=" + access_token;
                WebClient webClient = new WebClient();
                webClient.Encoding = Encoding.UTF8;

                // When exist is true the data is sent with PUT; otherwise it is sent with POST.
                string method = exist ? "PUT" : "POST";
                try
                {
                    webClient.Headers[HttpRequestHeader.ContentType] = "application/json";
                    string response = webClient.UploadString(uri, method, data);
                    // Parsing happens inside the try block, so a reply that does not decode to a
                    // Hashtable is also reported as status_code "error" instead of being thrown.
                    Hashtable jsonObj = (Hashtable)returnJson(response);
                    jsonObj["raw_response"] = response;
                    jsonObj["status_code"] = "ok";
                    jsonObj["response"] = "completed successfully.";
                    return jsonObj;
                }
                catch (Exception err)
                {
                    Hashtable jsonObj = new Hashtable();
                    jsonObj["status_code"] = "error";
                    jsonObj["response"] = err.Message;
                    return jsonObj;
                }
                finally
                {
                    webClient.Dispose();
                }
            }
            else
            {
                return null;
            }
        }

        public Hashtable PostCanvasSISImport(string filename)
        {
            // Convenience overload that sends the file with the extension "csv".
            return PostCanvasSISImport(filename,"csv");
        }

        /// <summary>
        /// Unlike PostCanvasSISImport, this does not call validateSettings. It relies on
        /// sub_domain, account_id and access_token already being set, and network or parse errors
        /// propagate to the caller.
        /// </summary>
        public Hashtable CheckStatus(string sis_import_id)
        {
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls |
                                                    SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            string uri = "https://" + sub_domain + ".instructure.com/api/v1/accounts/" + account_id + "/sis_imports/" + sis_import_id + ".json?access_token=" + access_token;
            NameValueCollection outgoingQueryString = new NameValueCollection();

            using (WebClient webClient = new WebClient())
            {
                outgoingQueryString.Add("access_token", access_token);
                webClient.QueryString = outgoingQueryString;

                byte[] reqHTML = webClient.DownloadData(uri);

                string TempStr = System.Text.Encoding.UTF8.GetString(reqHTML);
                Hashtable jsonObj = (Hashtable)returnJson(TempStr);
                jsonObj["raw_response"] = TempStr;
                return jsonObj;
            }
        }



        private Hashtable returnJson(string s)
        {
            // The decoded value must be a Hashtable, or this cast throws InvalidCastException.
            return (Hashtable)JSON.JsonDecode(s);
        }
    }

}

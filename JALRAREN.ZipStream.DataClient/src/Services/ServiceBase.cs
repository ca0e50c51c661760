using System.Net;
using System.Text;
using System;
using JALRAREN.Common;
using JALRAREN.Common.Extensions;

namespace JALRAREN.ZipStream.DataClient.Services
{
    /// <summary>
    /// One request is held at a time; each Create call replaces the previous request and its
    /// settings.
    /// </summary>
    public class ServiceBase
    {
        protected string _baseUrl;
        private string _RequestUri;
        private string _credentials;
        protected HttpWebRequest request;

        private ContentType _contentType;

        /// <summary>
        /// Default contructor. Sets the base URL for the service.
        /// </summary>
        protected ServiceBase()
        {
            _baseUrl = "https://webspace.service.example/Services.ZipStream";
        }

        /// <summary>
        /// Set the private variables for later use in getting the response and create the HttpWebRequest
        /// </summary>
        /// <param name="Uri">Full or partial URL to the resource being requested</param>
        /// <param name="contentType"></param>
        protected void CreateGetRequest(string Uri, ContentType contentType, string serviceUsername, string servicePassword)
        {
            _RequestUri = Uri;
            _contentType = contentType;
            // The username and password are joined with a colon and Base64-encoded for the
            // Authorization header.
            _credentials = EncodeTo64(string.Format("{0}:{1}", serviceUsername, servicePassword));
            CreateRequest("GET");
        }

        /// <summary>
        /// Set the private variables for later use in posting to the response and create the HttpWebRequest
        /// </summary>
        /// <param name="Uri">Full or partial URL to the resource being requested</param>
        /// <param name="contentType"></param>
        protected void CreatePostRequest(string Uri,
            ContentType contentType, string serviceUsername, string servicePassword)
        {
            _RequestUri = Uri;
            _contentType = contentType;
            _credentials = EncodeTo64(string.Format("{0}:{1}", serviceUsername, servicePassword));
            CreateRequest("POST");
        }

        /// <summary>
        /// Using the request URI, create the HttpWebRequest object
        /// </summary>
        /// <param name="requestMethod">The HttpWebRequest method (GET, POST, etc.) to use</param>
        private void CreateRequest(string requestMethod)
        {
            try
            {
                // This sets the process-wide protocol list and affects every later connection in
                // the application, not just this request; any failure here is ignored so the
                // request is still built.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            }
            catch (Exception)
            {
                //do nothing
            }

            // The URI is appended straight to the base URL, so it must start with "/" or the path
            // joins the last segment of the base URL.
            request = (HttpWebRequest)WebRequest.Create(_baseUrl + _RequestUri);
            // GetName reads the Name attribute on the enum member, so every member needs one.
            request.ContentType = _contentType.GetName();
            request.Method = requestMethod;

            // The scheme name and the Base64 text are joined with no space between them, so the
            // header value is that name followed directly by the encoded "user:pass" string.
            request.Headers.Add("Authorization", "ZalvaRaRequest" + _credentials);
        }

        /// <summary>
        /// The service's public URL, or, when the environment variable names a base address (e.g.
        /// ZALVARA_BING_URL=http://127.0.0.1:8787), that base followed by the public host and path:
        /// "https://dev.virtualearth.net/REST/v1/Locations" becomes
        /// "http://127.0.0.1:8787/dev.virtualearth.net/REST/v1/Locations".
        /// </summary>
        public static string ServiceUrl(string publicUrl, string variable)
        {
            string baseUrl = Environment.GetEnvironmentVariable(variable);
            if (string.IsNullOrEmpty(baseUrl))
                return publicUrl;
            return baseUrl.TrimEnd('/') + "/" + publicUrl.Substring(publicUrl.IndexOf("://") + 3);
        }

        /// <summary>
        /// Given a user ID and password, this will generate a string suitable for being passed as a request header
        /// </summary>
        /// <param name="input">User ID and password concatenated with a colon in between. ex. "user:pass"</param>
        /// <returns>A string created using Base 64 encoding for the input</returns>
        public static string EncodeTo64(string input)
        {
            // ASCII encoding turns any non-ASCII character in the username or password into '?',
            // so such credentials are sent altered. Example: "ab:cd" gives "YWI6Y2Q=".
            return Convert.ToBase64String(Encoding.ASCII.GetBytes(input));
        }

        /// <summary>
        /// Content Type as used by HTML coding used to specify response
        /// </summary>
        protected enum ContentType
        {
            [Name("application/json")]
            Json,
            [Name("application/xml")]
            Xml
        }
    }
}

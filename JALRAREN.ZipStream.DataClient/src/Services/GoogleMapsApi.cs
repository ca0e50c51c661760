/*
 * Wraps Google Maps Platform web services (Geocoding, Directions, Routes and Static Maps) behind
 * synchronous methods that return flat response objects or Bitmaps, reporting an error string and
 * a from-cache flag through out parameters. Each public lookup builds a request URL, plus a JSON
 * body for routes, and checks the process-wide GlobalCachingProvider under that URL or
 * URL-plus-body key unless overrideCache is set. It then sends the request through SendRequest,
 * SendRequestPost or SendMapRequest, maps the reply onto its own response type, counts it and
 * caches it. The private helpers catch everything and report through success and errorMessage,
 * which the public methods turn into a null return with error set. The Validate methods each test
 * a caller-supplied key against one service, while the other methods use the key held by the
 * instance.
 */
namespace JALRAREN.ZipStream.DataClient.Services
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Text;
    using System.Threading;
    using System.Web;
    using Data.Entities.ZipStream.GoogleMapsPlatform;
    using JALRAREN.Common.Extensions;
    using Newtonsoft.Json;
    using Formatting = Newtonsoft.Json.Formatting;
    using Newtonsoft.Json.Linq;
    using JALRAREN.Data.Entities.ZipStream;
    /// <summary>
    /// Holds one API key and a running count of fetched results; the cache it reads and writes is a
    /// shared singleton, so entries outlive the instance and are seen by every other instance.
    /// </summary>
    public class GoogleMapsApi
    {
        private HttpWebRequest request;
        /// <summary>
        /// Runs the SQL ZIP-code lookups that the waypoint routing method uses to turn numeric
        /// entries into coordinates before calling the Routes service.
        /// </summary>
        private FeedManager feedManager;

        /// <summary>
        /// Appended as the key parameter by every lookup method, and therefore part of every cache
        /// key, so replacing it through SetUserKey makes earlier cached entries unreachable under
        /// the new key.
        /// </summary>
        private string _googleApiKey;
        private string _ipAddress;
        /// <summary>
        /// Incremented once per result actually fetched from the service and stored in the cache;
        /// cache hits, failures and the per-chunk directions calls in RoutingMap do not add to it.
        /// </summary>
        private Int64 _googleDataRequestCount;

        /// <summary>
        /// The security protocol is set here on the process-wide ServicePointManager, so it affects
        /// every HttpWebRequest in the process, not only this class's requests.
        /// </summary>
        public GoogleMapsApi(string googleApiKey, string ipAddress)
        {
            _googleApiKey = googleApiKey;
            _ipAddress = ipAddress;

            feedManager = new FeedManager();
            try
            {
                // Any exception from this assignment is swallowed, for example on a runtime that
                // rejects one of the listed protocol values, so construction still succeeds and
                // the existing protocol setting stays in force.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls | System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;
            }
            catch (Exception x)
            {
            }
        }

        /// <summary>
        /// The key must match exactly what a lookup stored, which is the full request URL including
        /// the API key, or for routes the URL followed by "/" and the JSON request body.
        /// </summary>
        public void RemoveItem(string key)
        {
            Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.RemoveItem(key);
        }

        /// <summary>
        /// Clears the shared singleton cache, so cached results of every GoogleMapsApi instance in
        /// the process are dropped, along with anything else stored in that provider.
        /// </summary>
        public void ClearGlobalCache()
        {
            Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.ClearCache();
        }

        /// <summary>
        /// Changes the key only for later lookups; the Validate methods ignore it because they take
        /// their key as an argument.
        /// </summary>
        public void SetUserKey(string googleApiKey)
        {
            _googleApiKey = googleApiKey;
        }

        /// <summary>
        /// Reads the counter without synchronisation; the value reflects only the increments made
        /// by this instance.
        /// </summary>
        public Int64 GoogleDataRequestCount()
        {
            return _googleDataRequestCount;
        }

        /// <summary>
        /// Sends one fixed geocoding query with the given key and returns true only when the JSON
        /// status is "OK"; error carries the service's error_message text, which can be empty even
        /// on a false result.
        /// </summary>
        public bool ValidateGeocodingService(string googleApiKey, out string error)
        {
            error = string.Empty;
            try
            {
                // ServiceBase.ServiceUrl receives the public endpoint together with a setting
                // name, and its result is the base that the query string is appended to.
                StringBuilder googlePath = new StringBuilder(ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/geocode/json", "ZALVARA_GOOGLE_URL"));
                googlePath.Append("?address=").Append(Uri.EscapeDataString("100 example street, springfield, il 62701"));
                googlePath.Append("&key=").Append(googleApiKey);

                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(googlePath.ToString());
                request.ContentType = "application/json";
                request.Method = "GET";
                // The response is not disposed here; only the stream reader below is.
                HttpWebResponse response = (HttpWebResponse)request.GetResponse();

                ApiKeyValidationResponse model = null;

                using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                {
                    string json = streamReader.ReadToEnd();
                    // A response that does not deserialize as ApiKeyValidationResponse throws
                    // inside the try and is reported through the generic messages in the catch
                    // below.
                    model = JsonConvert.DeserializeObject<ApiKeyValidationResponse>(json);                    
                }

                // Copied before the status test, so a non-OK reply such as REQUEST_DENIED still
                // hands the service's explanation back to the caller.
                error = model.ErrorMessage;

                if (model.Status == "OK")
                    return true;

                return false;
            }
            catch (Exception ex)
            {
                // The 401 case is recognised only by comparing the exact exception message text,
                // so a localised or differently worded message falls through to the connectivity
                // message instead.
                if (ex.Message == "The remote server returned an error: (401) Unauthorized.")
                    error = "Google Maps Platform Api key entered is not valid!";
                else
                    error = "We were unable to contact the Google Maps Platform API servers at maps.googleapis.coom. Check your internet connection and that you are not using a proxy network.";

                return false;
            }
        }
        /// <summary>
        /// Posts a fixed two-point driving request to the Routes endpoint with a "*" field mask;
        /// any successful HTTP reply counts as a valid key, whatever the returned body contains.
        /// </summary>
        public bool ValidateRoutingService(string googleApiKey, out string error)
        {
            error = string.Empty;
            try
            {
                // The key is appended directly after "?key=" in the base URL, with no escaping.
                string url = ServiceBase.ServiceUrl("https://routes.googleapis.com/directions/v2:computeRoutes?key=", "ZALVARA_GOOGLE_URL") + googleApiKey;

                string fieldMask = "*";

                var request = (HttpWebRequest)WebRequest.Create(url);
                request.ContentType = "application/json";
                request.Method = "POST";
                // The Routes service expects an X-Goog-FieldMask header naming the fields to
                // return, and "*" asks for all of them.
                request.Headers.Add("X-Goog-FieldMask", fieldMask);

                // An anonymous object serialises to the nested origin/destination location.latLng
                // shape that the Routes request expects, so no request entity type is needed for
                // the test.
                var body = new
                {
                    origin = new { location = new { latLng = new { latitude = 40.8266205, longitude = -74.5678516 } } },
                    destination = new { location = new { latLng = new { latitude = 38.897592, longitude = -77.037937 } } },
                    travelMode = "DRIVE"
                };

                string json = Newtonsoft.Json.JsonConvert.SerializeObject(body);

                using (var writer = new StreamWriter(request.GetRequestStream()))
                {
                    writer.Write(json);
                }

                using (var response = (HttpWebResponse)request.GetResponse())
                using (var reader = new StreamReader(response.GetResponseStream()))
                {
                    string responseBody = reader.ReadToEnd();

                    // Deserialising only confirms that the body parses as GeoRouteRequestResponse;
                    // a parse failure throws and is handled by the generic catch, which returns
                    // false.
                    var result = Newtonsoft.Json.JsonConvert.DeserializeObject<JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform.GeoRouteRequestResponse >(responseBody);

                    return true;
                }
            }
            catch (WebException webex)
            {
                error = webex.Message;
                // Without a response, for example on a DNS or connection failure, error keeps the
                // WebException message and nothing further can be read.
                if (webex.Response == null)
                    return false;
                string errorResponse;
                // An HTTP error status still carries a body, and the Routes service puts its JSON
                // error description there.
                using (var sr = new StreamReader(webex.Response.GetResponseStream()))
                {
                    errorResponse = sr.ReadToEnd();
                }

                try
                {
                    // Prefers the service's own message; if the body is not that JSON shape, or
                    // ServiceError is missing and dereferencing it throws, the raw body text is
                    // returned instead.
                    var googleError = Newtonsoft.Json.JsonConvert.DeserializeObject<ApiKeyErrorResponse>(errorResponse);
                    error = googleError.ServiceError.Message;
                }
                catch
                {
                    // A bare catch also covers the null dereference when the body parses but holds
                    // no ServiceError object.
                    error = errorResponse;
                }
                return false;
            }
            catch (Exception ex)
            {
                // Reached only for exceptions that are not WebException, because those are handled
                // by the catch above.
                if (ex.Message == "The remote server returned an error: (401) Unauthorized.")
                    error = "Google Maps Platform Api key entered is not valid!";
                else error = "We were unable to contact the Google Maps Platform API servers at maps.googleapis.coom. Check your internet connection and that you are not using a proxy network.";

                return false;
            }
        }
        /// <summary>
        /// Requests directions between two fixed ZIP values with the given key; true only when the
        /// JSON status is "OK", and exceptions other than WebException are not caught here and
        /// reach the caller.
        /// </summary>
        public bool ValidateDirectionsService(string googleApiKey, out string error)
        {
            error = string.Empty;
            try
            {
                // This is a GET with every parameter in the query string, so the key is exposed in
                // the URL rather than in a header.
                StringBuilder googlePath = new StringBuilder(ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/directions/json", "ZALVARA_GOOGLE_URL"));
                googlePath.Append("?origin=").Append("07869");
                googlePath.Append("&destination=").Append("07801");
                googlePath.Append("&key=").Append(googleApiKey);

                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(googlePath.ToString());
                request.ContentType = "application/json";
                request.Method = "GET";
                HttpWebResponse response = (HttpWebResponse)request.GetResponse();

                ApiKeyValidationResponse model = null;

                using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                {
                    string json = streamReader.ReadToEnd();
                    model = JsonConvert.DeserializeObject<ApiKeyValidationResponse>(json);
                }

                // As in geocoding validation, error is set even when the status is OK, and is then
                // usually empty.
                error = model.ErrorMessage;

                if (model.Status == "OK")
                    return true;

                return false;
            }
            catch (WebException webex)
            {
                // Starts with the transport-level message and is replaced below when the service
                // returned a body.
                error = webex.Message;
                if (webex.Response == null)
                    return false;
                string errorResponse;
                using (var sr = new StreamReader(webex.Response.GetResponseStream()))
                {
                    errorResponse = sr.ReadToEnd();
                }

                try
                {
                    var googleError = JsonConvert.DeserializeObject<ApiKeyErrorResponse>(errorResponse);
                    error = googleError.ServiceError.Message;
                }
                catch
                {
                    error = errorResponse;
                }
                return false;
            }
        }

        /// <summary>
        /// Fetches a small static map centred on a fixed ZIP value; because the success reply is a
        /// PNG image, not JSON, the body is first tested for the PNG marker before any JSON parsing
        /// is tried.
        /// </summary>
        public bool ValidateStaticMapsService(string googleApiKey, out string error)
        {
            try
            {
                error = string.Empty;
                // Only center, size and key are sent; the map type falls back to the service
                // default.
                StringBuilder googlePath = new StringBuilder(ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/staticmap", "ZALVARA_GOOGLE_URL"));
                googlePath.Append("?center=").Append("07869");
                googlePath.Append("&size=").Append("400x400");
                googlePath.Append("&key=").Append(googleApiKey);

                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(googlePath.ToString());
                request.ContentType = "application/json";
                request.Method = "GET";
                HttpWebResponse response = (HttpWebResponse)request.GetResponse();

                ApiKeyValidationResponse model = null;

                using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                {
                    string json = streamReader.ReadToEnd();

                    // The PNG file signature contains the ASCII letters "PNG" right after its
                    // first byte, so an image body decoded as text contains that substring and is
                    // taken as proof that the key works.
                    if (json.Contains("PNG"))
                    {
                        return true;
                    }
                    // Reached when the body is not an image, in which case the service is expected
                    // to have sent a JSON status reply.
                    model = JsonConvert.DeserializeObject<ApiKeyValidationResponse>(json);
                }

                error = model.ErrorMessage;

                if (model.Status == "OK")
                    return true;

                return false;
            }
            catch (WebException webex)
            {
                // Exceptions other than WebException, including a failed JSON parse above, are not
                // caught by this method.
                error = webex.Message;
                if (webex.Response == null)
                    return false;
                string errorResponse;
                using (var sr = new StreamReader(webex.Response.GetResponseStream()))
                {
                    errorResponse = sr.ReadToEnd();
                }

                try
                {
                    var googleError = JsonConvert.DeserializeObject<ApiKeyErrorResponse>(errorResponse);
                    error = googleError.ServiceError.Message;
                }
                catch
                {
                    error = errorResponse;
                }
                return false;
            }
        }

        /// <summary>
        /// Forward-geocodes an address built from the supplied parts and returns the first match
        /// flattened into a GeocodeResponse, or null with error set; address is required, while
        /// city, state, ZIP and country are appended only when non-empty.
        /// </summary>
        public GeocodeResponse GeoCodeGoogle(out string error, out bool returnedFromCache, string address = "", string city = "", string state = "", string zipCode = "", string country = "", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            // Rejects an empty address even when the other parts are filled, so a city-only lookup
            // must put the city in address.
            if (address.IsNullOrEmpty())
            {
                error = "Address Required";
                return null;
            }

            StringBuilder geoAddress = new StringBuilder();
            // A four-character value that passes IsInteger is treated as a ZIP missing its leading
            // zero and is given one through Prepend before it is trimmed.
            if (address.IsInteger())
            {
                if (address.Length == 4)
                    address = address.Prepend("0");
                geoAddress.Append(address.Trim());
            }
            else
            {
                geoAddress.Append(address.Trim());
            }

            // Parts are joined with bare commas in a fixed order, for example address "1 Main St",
            // city "Springfield", state "IL" giving "1 Main St,Springfield,IL".
            StringBuilder query = new StringBuilder();
            query.Append(geoAddress.ToString());
            if (!city.IsNullOrEmpty())
                query.Append(",").Append(city.Trim());
            if (!state.IsNullOrEmpty())
                query.Append(",").Append(state.Trim());
            if (!zipCode.IsNullOrEmpty())
                query.Append(",").Append(zipCode.Trim());
            if (!country.IsNullOrEmpty())
                query.Append(",").Append(country.Trim());

            StringBuilder googlePath = new StringBuilder(ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/geocode/json", "ZALVARA_GOOGLE_URL"));
            // The whole comma-joined query is escaped as a single value, so commas and spaces
            // become %2C and %20 in the URL and the cache key.
            googlePath.Append("?address=").Append(Uri.EscapeDataString(query.ToString()));
            googlePath.Append("&key=").Append(_googleApiKey);

            // The cache key is the complete URL including the key, so the same address under a
            // different API key is fetched again; overrideCache skips only the read, and the fresh
            // result still replaces the entry.
            if (!overrideCache)
            {
                Object getFromCache = Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.GetItem(googlePath.ToString());

                if (getFromCache != null)
                {
                    returnedFromCache = true;
                    // The cast assumes the entry was stored by a geocoding method; this holds as
                    // long as only geocode URLs map to GeocodeResponse values in the shared cache.
                    return (GeocodeResponse)getFromCache;
                }
            }
            bool success = false;
            string errorMessage = string.Empty;

            Geocode geoCode = new Geocode();
            GeocodeResponse geoCodeResponse = new GeocodeResponse();

            // SendRequest never throws, so failure is seen only through success and errorMessage.
            string response = SendRequest(googlePath.ToString(), out success, out errorMessage);

            if (success)
            {
                geoCode = JsonConvert.DeserializeObject<Geocode>(response);
                // An empty result list leaves error holding the service status, for example
                // ZERO_RESULTS, and no cache entry is written, so the next call asks the service
                // again.
                if (geoCode.Results.Count == 0)
                {
                    error = geoCode.Status;
                    return null;
                }

                // Only the first result is used; any other candidates the service returned are
                // discarded.
                geoCodeResponse.BestMatch = geoCode.Results[0].FormattedAddress;
                geoCodeResponse.Latitude = geoCode.Results[0].Geometry.Location.Lat.ToString();
                geoCodeResponse.Longitude = geoCode.Results[0].Geometry.Location.Lng.ToString();

                // Each component is looked up by type tag and its short name is taken, with a
                // missing component giving an empty string rather than null.
                string streetNumber = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("street_number")).FirstOrDefault()?.ShortName ?? "";
                string route = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("route")).FirstOrDefault()?.ShortName ?? "";

                // Street number and route are always joined with a space, so a result with neither
                // gives a single space and one with only a route gives a leading space.
                geoCodeResponse.Street = string.Format("{0} {1}", streetNumber, route);

                string locality = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("locality")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.City = locality;

                string administrativeAreaLevel1 = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("administrative_area_level_1")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.State = administrativeAreaLevel1;

                string postalCode = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("postal_code")).FirstOrDefault()?.ShortName ?? "";
                string postalCodeSuffix = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("postal_code_suffix")).FirstOrDefault()?.ShortName ?? "";

                // Always hyphenated: "12345" with suffix "6789" gives "12345-6789", and a missing
                // suffix still leaves a trailing hyphen, as in "12345-".
                geoCodeResponse.Zip = string.Format("{0}-{1}", postalCode, postalCodeSuffix);

                string administrativeAreaLevel2 = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("administrative_area_level_2")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.County = administrativeAreaLevel2;

                string neighborhood = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("neighborhood")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.District = neighborhood;

                string countryName = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("country")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.Country = countryName;

                // Carries the geometry location type string from the service, unchanged, as the
                // confidence value.
                geoCodeResponse.Confidence = geoCode.Results[0].Geometry.LocationType;

                // Counted only on this path, after a successful parse with at least one result.
                _googleDataRequestCount++;
                // Stored under the same URL string that was looked up above, so a later identical
                // call is answered from the cache.
                Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.AddItem(googlePath.ToString(), geoCodeResponse);
            }
            else
            {
                error = errorMessage;
                return null;
            }

            return geoCodeResponse;
        }

        /// <summary>
        /// Same flow as GeoCodeGoogle, but with one free-text query instead of separate address
        /// parts.
        /// </summary>
        public GeocodeResponse GeoCodeGoogleSingle(out string error, out bool returnedFromCache, string query = "", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            if (query.IsNullOrEmpty())
            {
                error = "Query Required";
                return null;
            }

            StringBuilder geoAddress = new StringBuilder();
            // The padded value is written back to query, and the URL below is built from query, so
            // a four-character numeric input is sent with its added leading character but without
            // trimming.
            if (query.IsInteger())
            {
                if (query.Length == 4)
                    query = query.Prepend("0");
                geoAddress.Append(query.Trim());
            }
            else
            {
                geoAddress.Append(query.Trim());
            }

            StringBuilder googlePath = new StringBuilder(ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/geocode/json", "ZALVARA_GOOGLE_URL"));
            // The query is escaped as one value; the cache key is the resulting URL, so different
            // spellings of the same place are cached separately.
            googlePath.Append("?address=").Append(Uri.EscapeDataString(query.ToString()));
            googlePath.Append("&key=").Append(_googleApiKey);

            if (!overrideCache)
            {
                Object getFromCache = Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.GetItem(googlePath.ToString());

                if (getFromCache != null)
                {
                    returnedFromCache = true;
                    return (GeocodeResponse)getFromCache;
                }
            }
            bool success = false;
            string errorMessage = string.Empty;

            Geocode geoCode = new Geocode();
            GeocodeResponse geoCodeResponse = new GeocodeResponse();

            string response = SendRequest(googlePath.ToString(), out success, out errorMessage);

            if (success)
            {
                geoCode = JsonConvert.DeserializeObject<Geocode>(response);
                if (geoCode.Results.Count == 0)
                {
                    error = geoCode.Status;
                    return null;
                }

                geoCodeResponse.BestMatch = geoCode.Results[0].FormattedAddress;
                geoCodeResponse.Latitude = geoCode.Results[0].Geometry.Location.Lat.ToString();
                geoCodeResponse.Longitude = geoCode.Results[0].Geometry.Location.Lng.ToString();

                string streetNumber = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("street_number")).FirstOrDefault()?.ShortName ?? "";
                string route = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("route")).FirstOrDefault()?.ShortName ?? "";

                geoCodeResponse.Street = string.Format("{0} {1}", streetNumber, route);

                string locality = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("locality")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.City = locality;

                string administrativeAreaLevel1 = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("administrative_area_level_1")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.State = administrativeAreaLevel1;

                string postalCode = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("postal_code")).FirstOrDefault()?.ShortName ?? "";
                string postalCodeSuffix = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("postal_code_suffix")).FirstOrDefault()?.ShortName ?? "";

                geoCodeResponse.Zip = string.Format("{0}-{1}", postalCode, postalCodeSuffix);

                string administrativeAreaLevel2 = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("administrative_area_level_2")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.County = administrativeAreaLevel2;

                string neighborhood = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("neighborhood")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.District = neighborhood;

                string countryName = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("country")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.Country = countryName;

                geoCodeResponse.Confidence = geoCode.Results[0].Geometry.LocationType;

                _googleDataRequestCount++;
                Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.AddItem(googlePath.ToString(), geoCodeResponse);
            }
            else
            {
                error = errorMessage;
                return null;
            }

            return geoCodeResponse;
        }
        /// <summary>
        /// Reverse-geocodes a latitude/longitude pair given as strings; the first returned address
        /// is flattened the same way as in forward geocoding.
        /// </summary>
        public GeocodeResponse GeoCodeGoogleReverse(out string error, out bool returnedFromCache, string latitude = "", string longitude = "", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            if (latitude.IsNullOrEmpty())
            {
                error = "Latitude Required";
                return null;
            }

            if (longitude.IsNullOrEmpty())
            {
                error = "Longitude Required";
                return null;
            }

            StringBuilder googlePath = new StringBuilder(ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/geocode/json", "ZALVARA_GOOGLE_URL"));
            // Each coordinate is escaped separately and joined by a literal comma, as in
            // latlng=40.1,-74.2; the strings are not checked as numbers here, so the service
            // judges their validity.
            googlePath.Append("?latlng=").Append(string.Format("{0},{1}", Uri.EscapeDataString(latitude), Uri.EscapeDataString(longitude)));
            googlePath.Append("&key=").Append(_googleApiKey);

            if (!overrideCache)
            {
                Object getFromCache = Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.GetItem(googlePath.ToString());

                if (getFromCache != null)
                {
                    returnedFromCache = true;
                    return (GeocodeResponse)getFromCache;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;

            Geocode geoCode = new Geocode();
            GeocodeResponse geoCodeResponse = new GeocodeResponse();

            string response = SendRequest(googlePath.ToString(), out success, out errorMessage);

            if (success)
            {
                geoCode = JsonConvert.DeserializeObject<Geocode>(response);
                if (geoCode.Results.Count == 0)
                {
                    error = geoCode.Status;
                    return null;
                }

                geoCodeResponse.BestMatch = geoCode.Results[0].FormattedAddress;
                geoCodeResponse.Latitude = geoCode.Results[0].Geometry.Location.Lat.ToString();
                geoCodeResponse.Longitude = geoCode.Results[0].Geometry.Location.Lng.ToString();

                string streetNumber = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("street_number")).FirstOrDefault()?.ShortName ?? "";
                string route = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("route")).FirstOrDefault()?.ShortName ?? "";

                geoCodeResponse.Street = string.Format("{0} {1}", streetNumber, route);

                string locality = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("locality")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.City = locality;

                string administrativeAreaLevel1 = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("administrative_area_level_1")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.State = administrativeAreaLevel1;

                string postalCode = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("postal_code")).FirstOrDefault()?.ShortName ?? "";
                string postalCodeSuffix = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("postal_code_suffix")).FirstOrDefault()?.ShortName ?? "";

                geoCodeResponse.Zip = string.Format("{0}-{1}", postalCode, postalCodeSuffix);

                string administrativeAreaLevel2 = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("administrative_area_level_2")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.County = administrativeAreaLevel2;

                string neighborhood = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("neighborhood")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.District = neighborhood;

                string countryName = geoCode.Results[0].AddressComponents.Where(m => m.Types.Contains("country")).FirstOrDefault()?.ShortName ?? "";
                geoCodeResponse.Country = countryName;

                geoCodeResponse.Confidence = geoCode.Results[0].Geometry.LocationType;

                _googleDataRequestCount++;
                Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.AddItem(googlePath.ToString(), geoCodeResponse);
            }
            else
            {
                error = errorMessage;
                return null;
            }

            return geoCodeResponse;
        }

        /// <summary>
        /// Computes one driving or other-mode route between two free-text addresses through the
        /// Routes service and returns start, end, distance in miles, duration and the first leg's
        /// steps, or null with error set.
        /// </summary>
        public GeoRouteResponse GeoRouteGoogle(out string error, out bool returnedFromCache,
            string origin = "",
            string destination = "",
            string travelMode = "drive",
            bool overrideCache = false,
            bool metric = false,
            bool avoidHighways = false,
            bool avoidTolls = false,
            string departureTime = "")
        {
            error = "";
            returnedFromCache = false;

            // IsNullOrWhiteSpace on its own already covers the empty case, so both tests together
            // simply reject null, empty and blank input.
            if (origin.IsNullOrEmpty() || origin.IsNullOrWhiteSpace())
            {
                error = "Origin Required";
                return null;
            }

            if (destination.IsNullOrEmpty() || destination.IsNullOrWhiteSpace())
            {
                error = "Destination Required";
                return null;
            }

            var originPoint = new RouteWayPoint { Address = origin };
            var destinationPoint = new RouteWayPoint { Address = destination };


            var modifiers = new RouteModifiers
            {
                AvoidHighways = avoidHighways,
                AvoidTolls = avoidTolls

            };


            // Units follows the metric flag, but the TravelDistance computed below is always
            // converted from meters to miles whatever units were requested.
            var body = new GeoRouteRequestBody
            {
                Origin = originPoint,
                Destination = destinationPoint,
                TravelMode = travelMode,
                RouteModifiers = modifiers,
                Units = metric ? "METRIC" : "IMPERIAL",
                RoutingPreference = "TRAFFIC_AWARE_OPTIMAL",
                TrafficModel = "BEST_GUESS"
            };
            // A caller-supplied departure time is passed through unchanged, so it must already be
            // in the format the Routes service accepts.
            if (!string.IsNullOrEmpty(departureTime))
            {
                body.DepartureTime = departureTime;
            }
            else
            {
                // The round-trip "o" format gives a UTC timestamp with fractional seconds; because
                // this value goes into the request body, and so into the cache key, a default call
                // almost never matches an earlier cached entry.
                body.DepartureTime = DateTimeOffset.UtcNow.ToString("o");
            }


            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://routes.googleapis.com/directions/v2:computeRoutes", "ZALVARA_GOOGLE_URL"));
            url.Append("?key=").Append(_googleApiKey);
            string fieldMask = "*";

            string requestBody = JsonConvert.SerializeObject(body);

            // The cache key joins the URL and the serialized body with "/", so every body field,
            // including departure time and modifiers, must match for a hit.
            string googlePath = string.Format("{0}/{1}", url.ToString(), requestBody);

            if (!overrideCache)
            {
                Object getFromCache = Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.GetItem(googlePath);

                if (getFromCache != null)
                {
                    returnedFromCache = true;
                    return (GeoRouteResponse)getFromCache;
                }
            }

            GeoRouteRequestResponse requestResponse = null;
            bool success = false;
            string errorMessage = string.Empty;

            // The POST goes to the plain URL; the body is sent separately and is not part of the
            // request address.
            string response = SendRequestPost(url.ToString(), fieldMask, requestBody, out success, out errorMessage);

            GeoRouteResponse routeResponse = new GeoRouteResponse();

            if (success)
            {
                requestResponse = JsonConvert.DeserializeObject<GeoRouteRequestResponse>(response);
                // A reply with no routes returns null with an empty error, so a caller cannot tell
                // it from success by the error text alone.
                if (requestResponse.routes.Count == 0)
                {
                    error = "";
                    return null;
                }

                // Without intermediates the route has a single leg, so legs[0] supplies both the
                // start and end coordinates.
                routeResponse.RouteStart = string.Format("{0},{1}", requestResponse.routes[0].legs[0].startLocation.latLng.Latitude, requestResponse.routes[0].legs[0].startLocation.latLng.Longitude);
                routeResponse.RouteEnd = string.Format("{0},{1}", requestResponse.routes[0].legs[0].endLocation.latLng.Latitude, requestResponse.routes[0].legs[0].endLocation.latLng.Longitude);
                // Meters to statute miles, for example 16093 meters times 0.000621371192 is about
                // 10.0 miles.
                routeResponse.TravelDistance = requestResponse.routes[0].distanceMeters * 0.000621371192;
                // The service reports duration as seconds with an "s" suffix, so "3600s" becomes
                // "3600"; a value without "s" is kept as it is.
                routeResponse.TravelDuration = requestResponse.routes[0].duration.Contains('s') ? requestResponse.routes[0].duration.Substring(0, requestResponse.routes[0].duration.Length - 1) : requestResponse.routes[0].duration;

                // Only the first leg's steps are returned, which cover the whole route when there
                // are no intermediates.
                routeResponse.Steps = requestResponse.routes[0].legs[0].steps;

                _googleDataRequestCount++;
                // The route is cached under URL-plus-body, matching the lookup key above.
                Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.AddItem(googlePath.ToString(), routeResponse);
            }
            else
            {
                error = errorMessage;
                return null;
            }

            return routeResponse;
        }
        /// <summary>
        /// Routes through 2 to 25 ordered waypoints; each one may be a "lat,lng" pair, a ZIP
        /// resolved through the local table named by localDatabase, or free text, and the first and
        /// last become origin and destination.
        /// </summary>
        public GeoRouteResponse GeoRouteGoogleWayPoints(out string error, out bool returnedFromCache,
            IEnumerable<string> wayPoints,
            string localDatabase = "JALRARENZipCodePremium",
            string travelMode = "drive",
            bool overrideCache = false,
            bool metric = false,
            bool avoidHighways = false,
            bool avoidTolls = false,
            string departureTime = ""
            )
        {
            error = "";
            returnedFromCache = false;

            // Count() is evaluated more than once, so wayPoints is enumerated repeatedly; a lazily
            // produced sequence must yield the same items each time.
            if (wayPoints.Count() < 2)
            {
                error = "At least two wayPoints are required.";
                return null;
            }

            // The limit counts origin and destination too, so at most 23 intermediates are sent.
            if (wayPoints.Count() > 25)
            {
                error = "A maximum of 25 wayPoints is supported for driving and walking travel modes.  Please limit amount of wayPoints and try again.";
                return null;
            }

            // Materialised once so First, Last and the middle slice below all work on the same
            // snapshot.
            List<string> splitList = wayPoints.ToList();

            string wayPoint = splitList.First();
            var first = new RouteWayPoint();
            // A value accepted by IsValidLatLng is split on its comma and parsed with the
            // invariant culture, so "40.5,-74.2" gives latitude 40.5 and longitude -74.2 whatever
            // the machine's locale.
            if (wayPoint.IsValidLatLng())
            {
                string[] parts = wayPoint.Split(',');

                first.LatLng = new LatLng { Latitude = Convert.ToDouble(parts[0], CultureInfo.InvariantCulture), Longitude = Convert.ToDouble(parts[1], CultureInfo.InvariantCulture) };
            }
            else
            {
                // A numeric value is padded like the geocoding input and looked up by ZipCode;
                // when no row comes back, the ZIP string itself is sent as an address for the
                // service to geocode.
                if (wayPoint.IsInteger())
                {
                    if (wayPoint.Length == 4)
                        wayPoint = wayPoint.Prepend("0");
                    // The table name and the ZIP value are inserted into the SQL text by string
                    // formatting, so localDatabase must name a table with ZipCode, Latitude and
                    // Longitude columns.
                    DataTable dtResult = feedManager.ExecuteSql(string.Format("SELECT Latitude, Longitude FROM {0} WHERE ZipCode = '{1}'", localDatabase, wayPoint));

                    // Only the first row is used; its columns 0 and 1 must be latitude and
                    // longitude in that order, as selected.
                    if (dtResult.Rows.Count == 0)
                        first.Address = wayPoint;
                    else
                        first.LatLng = new LatLng { Latitude = Convert.ToDouble(dtResult.Rows[0][0].ToString(), CultureInfo.InvariantCulture), Longitude = Convert.ToDouble(dtResult.Rows[0][1].ToString(), CultureInfo.InvariantCulture) };

                }
                else
                {
                    first.Address = wayPoint;
                }

            }


            // set destination

            string lastWayPoint = splitList.Last();
            // The destination gets exactly the same three-way resolution as the origin.
            var last = new RouteWayPoint();
            if (lastWayPoint.IsValidLatLng())
            {
                string[] parts = lastWayPoint.Split(',');

                last.LatLng = new LatLng { Latitude = Convert.ToDouble(parts[0], CultureInfo.InvariantCulture), Longitude = Convert.ToDouble(parts[1], CultureInfo.InvariantCulture) };
            }
            else
            {
                if (lastWayPoint.IsInteger())
                {
                    if (lastWayPoint.Length == 4)
                        lastWayPoint = lastWayPoint.Prepend("0");
                    // Same lookup as for the origin; a two-item list with the same ZIP in both
                    // places runs the query twice.
                    DataTable dtResult = feedManager.ExecuteSql(string.Format("SELECT Latitude, Longitude FROM {0} WHERE ZipCode = '{1}'", localDatabase, lastWayPoint));
                    if (dtResult.Rows.Count == 0)
                        last.Address = lastWayPoint;
                    else
                        last.LatLng = new LatLng { Latitude = Convert.ToDouble(dtResult.Rows[0][0].ToString(), CultureInfo.InvariantCulture), Longitude = Convert.ToDouble(dtResult.Rows[0][1].ToString(), CultureInfo.InvariantCulture) };

                }
                else
                {
                    last.Address = lastWayPoint;
                }

            }


            /// set the intermediate waypoints

            var intermediates = new List<RouteWayPoint>();

            // get remaining waypoints
            var middlePoints = splitList.Skip(1).Take((splitList.Count - 1) - 1);
            // Handles the middle entries, for example ["A","B","C","D"] giving B and C, in their
            // original order; a two-point list gives an empty slice and no intermediates.
            middlePoints.ToList().ForEach(item =>
            {

                var routePoints = new RouteWayPoint();
                if (item.IsValidLatLng())
                {
                    string[] parts = item.Split(',');

                    routePoints.LatLng = new LatLng { Latitude = Convert.ToDouble(parts[0], CultureInfo.InvariantCulture), Longitude = Convert.ToDouble(parts[1], CultureInfo.InvariantCulture) };
                }
                else
                {
                    if (item.IsInteger())
                    {
                        if (item.Length == 4)
                            item = item.Prepend("0");
                        // One query per numeric intermediate, run in sequence before the route
                        // request is sent.
                        DataTable dtResult = feedManager.ExecuteSql(string.Format("SELECT Latitude, Longitude FROM {0} WHERE ZipCode = '{1}'", localDatabase, item));

                        if (dtResult.Rows.Count == 0)
                            routePoints.Address = item;
                        else
                            routePoints.LatLng = new LatLng { Latitude = Convert.ToDouble(dtResult.Rows[0][0].ToString(), CultureInfo.InvariantCulture), Longitude = Convert.ToDouble(dtResult.Rows[0][1].ToString(), CultureInfo.InvariantCulture) };
                    }
                    else
                    {
                        routePoints.Address = item;
                    }

                }
                // Every middle entry produces exactly one RouteWayPoint, either with LatLng or
                // with Address set, so the order of the input is kept.
                intermediates.Add(routePoints);
            });


            var modifiers = new RouteModifiers
            {
                AvoidHighways = avoidHighways,
                AvoidTolls = avoidTolls

            };


            // Unlike GeoRouteGoogle, Units is not set here, and DepartureTime is set only when the
            // caller gives one.
            var body = new GeoRouteRequestBody
            {
                Origin = first,
                Destination = last,
                Intermediates = intermediates,
                TravelMode = travelMode,
                RouteModifiers = modifiers,
                RoutingPreference = "TRAFFIC_AWARE_OPTIMAL",
                TrafficModel = "BEST_GUESS"
            };


            // Without a departure time the field stays null and is left out of the JSON by the
            // serializer settings below, which also keeps the cache key stable between identical
            // calls.
            if (!string.IsNullOrEmpty(departureTime))
            {
                body.DepartureTime = departureTime;
            }


            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://routes.googleapis.com/directions/v2:computeRoutes", "ZALVARA_GOOGLE_URL"));
            url.Append("?key=").Append(_googleApiKey);
            string fieldMask = "*";

            // Null properties are dropped, so a waypoint sends only the LatLng or Address that was
            // set; RouteWayPointConverter takes part in writing waypoint values.
            string requestBody = JsonConvert.SerializeObject(body, new JsonSerializerSettings()
            {
                NullValueHandling = NullValueHandling.Ignore,
                Converters = new List<JsonConverter> { new RouteWayPointConverter() }
            });

            // The key includes the whole serialized body, so the same points in a different order,
            // mode or modifier setting are cached separately.
            string googlePath = string.Format("{0}/{1}", url.ToString(), requestBody);

            if (!overrideCache)
            {
                Object getFromCache = Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.GetItem(googlePath);

                if (getFromCache != null)
                {
                    returnedFromCache = true;
                    return (GeoRouteResponse)getFromCache;
                }
            }

            GeoRouteRequestResponse requestResponse = null;
            bool success = false;
            string errorMessage = string.Empty;

            string response = SendRequestPost(url.ToString(), fieldMask, requestBody, out success, out errorMessage);

            GeoRouteResponse routeResponse = new GeoRouteResponse();

            if (success)
            {
                requestResponse = JsonConvert.DeserializeObject<GeoRouteRequestResponse>(response);
                // Unlike GeoRouteGoogle, a missing routes array is also handled here, and both
                // cases report "Route Not Available".
                if (requestResponse.routes == null || requestResponse.routes.Count == 0)
                {
                    error = "Route Not Available";
                    return null;
                }

                // The start comes from the first leg of the first route and the end from that
                // route's last leg, since each intermediate adds one leg.
                routeResponse.RouteStart = string.Format("{0},{1}", requestResponse.routes[0].legs[0].startLocation.latLng.Latitude, requestResponse.routes[0].legs[0].startLocation.latLng.Longitude);
                // With three waypoints the route has two legs, and legs.Last() is the leg that
                // ends at the destination.
                routeResponse.RouteEnd = string.Format("{0},{1}", requestResponse.routes[0].legs.Last().endLocation.latLng.Latitude, requestResponse.routes[0].legs.Last().endLocation.latLng.Longitude);
                // Distance and duration are for the whole route, not one leg, converted as in
                // GeoRouteGoogle.
                routeResponse.TravelDistance = requestResponse.routes[0].distanceMeters * 0.000621371192;
                routeResponse.TravelDuration = requestResponse.routes[0].duration.Contains('s') ? requestResponse.routes[0].duration.Substring(0, requestResponse.routes[0].duration.Length - 1) : requestResponse.routes[0].duration;

                routeResponse.Legs = new List<Leg>();
                routeResponse.Steps = new List<Step>();
                // Gathers every leg and, in order, every step of every leg across all returned
                // routes into one flat list each.
                foreach (Route route in requestResponse.routes)
                {
                    foreach (Leg leg in route.legs)
                    {
                        routeResponse.Legs.Add(leg);
                        foreach (Step step in leg.steps)
                            routeResponse.Steps.Add(step);

                    }
                }


                _googleDataRequestCount++;
                // Cached under URL-plus-body after a successful parse with at least one route.
                Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.AddItem(googlePath.ToString(), routeResponse);
            }
            else
            {
                error = errorMessage;
                return null;
            }

            return routeResponse;
        }

        /// <summary>
        /// Fetches a static map image centred on the query with the given map type and size; the
        /// Bitmap is cached by full URL, so a cache hit returns the stored object itself.
        /// </summary>
        public Bitmap LocationMap(out string error, out bool returnedFromCache, string query = "", string mapType = "roadmap", string mapSize = "400x400", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            StringBuilder googlePath = new StringBuilder(ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/staticmap", "ZALVARA_GOOGLE_URL"));
            // The query is escaped, while mapSize and mapType are appended raw and must already be
            // URL-ready values such as "400x400" and "roadmap".
            googlePath.Append("?center=").Append(Uri.EscapeDataString(query));
            googlePath.Append("&size=").Append(mapSize);
            googlePath.Append("&maptype=").Append(mapType);
            googlePath.Append("&key=").Append(_googleApiKey);

            if (!overrideCache)
            {
                Object getFromCache = Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.GetItem(googlePath.ToString());

                if (getFromCache != null)
                {
                    returnedFromCache = true;
                    return (Bitmap)getFromCache;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;

            // A failed download yields null with success false; only a successful image is counted
            // and cached.
            Bitmap response = SendMapRequest(googlePath.ToString(), out success, out errorMessage);

            if (success)
            {
                _googleDataRequestCount++;
                // The stored Bitmap is the same object returned to the caller, so disposing the
                // returned image also disposes the one held in the cache.
                Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.AddItem(googlePath.ToString(), response);
            }
            else
            {
                error = errorMessage;
                return null;
            }

            return response;
        }
        /// <summary>
        /// Draws a route map: the waypoints are sent in chunks to the Directions service, each
        /// chunk's overview polyline is collected, and one static map with S, numbered and E
        /// markers plus every polyline path is fetched and cached.
        /// </summary>
        public Bitmap RoutingMap(out string error, out bool returnedFromCache, string[] wayPoints, string localDatabase = "JALRARENZipCodePremium", string mapType = "roadmap", string mapSize = "400x400", bool overrideCache = false, bool metric = false)
        {
            error = "";
            returnedFromCache = false;

            // There is no upper limit here; lists longer than 25 are split into chunks by the loop
            // below.
            if (wayPoints.Count() < 2)
            {
                error = "At least two wayPoints are required.";
                return null;
            }

            // The overall first and last entries are passed to every directions request and used
            // as the S and E markers on the map.
            string origin = wayPoints.First(); // Use the first waypoint as the starting point
            string destination = wayPoints.Last(); // Use the last waypoint as the destination
            List<string> waypoints = wayPoints.Skip(1).Take(wayPoints.Count() - 2).ToList(); // Use the remaining waypoints

            // Always true, so every directions request asks the service to reorder its waypoints
            // with optimize:true.
            bool optimizeWaypoints = true;
            bool success = false;
            string errorMessage = string.Empty;

            /// Step 1: Breakdown waypoints into legs.
            /// Google API limits waypoints to 25, so we need to breakdown the legs into chunks of 25.
            var chunkSize = 25;

            // Keeps each parsed directions reply in order, one per chunk that was sent.
            List<JObject> rawJsonRequests = new List<JObject>();
            List<string> polylineEncodedPaths = new List<string>();
            // Carries the last entry of the previous chunk into the next one so the chunks join.
            string chunkStartAddress = wayPoints[0];

            // Steps by 24 so neighbouring chunks share one entry: with 30 waypoints, i=0 takes
            // entries 0 to 24 and i=24 takes entries 24 to 29; with exactly 25, the second pass at
            // i=24 gets a single entry and is skipped.
            for (int i = 0; i < wayPoints.Length; i += chunkSize - 1)
            {
                /// Break into chunks.  Get 25 waypoints.
                string[] chunk = wayPoints.Skip(i).Take(Math.Min(chunkSize, wayPoints.Length - i)).ToArray();
                // A trailing chunk of one entry is already covered as the last entry of the
                // previous chunk.
                if (chunk.Length < 2)
                    continue; // Ensure there are at least 2 waypoints (origin + end)

                /// For each subsequent request, replace the beginning
                /// of the request with the last way point of the previous request
                /// to ensure that the legs are connected.
                if (i != 0)
                {
                    // With the step of 24 the first entry of the chunk is already the previous
                    // chunk's last one, so this keeps the same value in that position.
                    chunk = new[] { chunkStartAddress }.Concat(chunk.Skip(1)).ToArray();
                }

                // The chunk, including its own first and last entries, goes in the waypoints
                // parameter while origin and destination stay the overall ones.
                string url = BuildDirectionsUrl(origin, destination, chunk, optimizeWaypoints, _googleApiKey);
                // Call the API
                string directions = SendRequest(url, out success, out errorMessage);
                // A failed chunk ends the whole call with null before any map is requested, and
                // nothing is cached.
                if (!success)
                {
                    error = errorMessage;
                    return null;
                }
                // Parse errors here and in the checks below are outside the try further down and
                // reach the caller.
                JObject json = JObject.Parse(directions);
                // An empty routes array means no route was found; the reply then normally carries
                // a status and may carry an error_message.
                if (!json["routes"].HasValues)
                {
                    // error_message is preferred when present, otherwise the status string such as
                    // ZERO_RESULTS is used.
                    error = (string)json["error_message"] ?? (string)json["status"];
                    return null;
                }
                rawJsonRequests.Add(json);

                // The overview polyline is the encoded path for the whole chunk, which is the
                // shape later drawn on the static map.
                string encodedPath = json["routes"][0]["overview_polyline"]["points"].ToString();
                // Encoded polylines use characters that are special in a query string, so each one
                // is URL-encoded before it goes into the map URL.
                polylineEncodedPaths.Add(HttpUtility.UrlEncode(encodedPath));


                // Remembers the chunk's last entry for the next pass.
                chunkStartAddress = chunk[chunk.Length - 1];
            }


            // Build and request the Static Maps API URL
            string encodedPathCombined = string.Join("|", polylineEncodedPaths);
            // Only the static map part is guarded; exceptions from building the URL or the request
            // are returned as error with a null map.
            try
            {
                // The full waypoint list is passed in, and the map URL carries one path per chunk,
                // so the cache key depends on both the points and the polylines returned.
                string staticMapUrl = BuildStaticMapUrl(origin, destination, wayPoints, polylineEncodedPaths, _googleApiKey, mapType, mapSize);

                // The cache is consulted only after every directions request, because its key is
                // the map URL, which needs the polylines.
                if (!overrideCache)
                {
                    Object getFromCache = Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.GetItem(staticMapUrl);

                    if (getFromCache != null)
                    {
                        returnedFromCache = true;
                        return (Bitmap)getFromCache;
                    }
                }

                // SendMapRequest never throws, so failure is seen only through success.
                Bitmap mapResponse = SendMapRequest(staticMapUrl, out success, out errorMessage);

                if (success)
                {
                    // Counts the map only; the directions calls made for the chunks are not
                    // counted.
                    _googleDataRequestCount++;
                    Common.Caching.GlobalCaching.GlobalCachingProvider.Instance.AddItem(staticMapUrl, mapResponse);
                }
                else
                {
                    error = errorMessage;
                    return null;
                }

                return mapResponse;
            }
            catch (Exception ex)
            {
                error = ex.Message;
                return null;
            }
        }


        /// <summary>
        /// Sends a GET and returns the body as text; it never throws, and on failure returns an
        /// empty string with success false and errorMessage filled in.
        /// </summary>
        private string SendRequest(string url, out bool success, out string errorMessage)
        {
            string response = "";
            try
            {
                try
                {
                    // Reset on every call, so a narrower setting left by SendRequestPost is
                    // widened again before this request.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls | System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;
                }
                catch (Exception x)
                {
                }
                // Allows three attempts in total for the 429 branch: the counter drops to 2 and 1
                // with a one-second wait after each, and the third failure rethrows to the outer
                // catch, which then reports failure.
                int retryAttempts = 3;

                // Leaves the loop only by break after success or a non-retried failure, or by the
                // rethrow when retries run out.
                while (true)
                {
                    try
                    {
                        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url.ToString());
                        request.ContentType = "application/json";
                        request.Method = "GET";
                        HttpWebResponse webresponse = (HttpWebResponse)request.GetResponse();

                        using (StreamReader streamReader = new StreamReader(webresponse.GetResponseStream()))
                        {
                            success = true;
                            errorMessage = string.Empty;
                            response = streamReader.ReadToEnd();
                            break;
                        }
                    }
                    catch (WebException webex)
                    {
                        success = false;
                        errorMessage = webex.Message;
                        // On 403 the body is read for the service's JSON explanation; other
                        // WebExceptions keep the transport message.
                        if (webex.Message == "The remote server returned an error: (403) Forbidden.")
                        {
                            string errorResponse;
                            using (var sr = new StreamReader(webex.Response.GetResponseStream()))
                            {
                                errorResponse = sr.ReadToEnd();
                            }

                            try
                            {
                                var googleError = JsonConvert.DeserializeObject<ApiKeyErrorResponse>(errorResponse);
                                errorMessage = googleError.ServiceError.Message;
                            }
                            catch
                            {
                                errorMessage = errorResponse;
                            }
                        }
                        // Any WebException ends the loop without retrying.
                        response = "";
                        break;
                    }
                    catch (Exception ex)
                    {
                        // The retry is chosen by exact message text, and only for exceptions that
                        // are not WebException, since those are caught above.
                        if (ex.Message == "The remote server returned an error: (429) Too Many Requests.")
                        {
                            // Pre-decrement: the rethrow happens when the count reaches zero, on
                            // the third matching failure.
                            if (--retryAttempts == 0)
                                throw;
                            Thread.Sleep(1000);
                        }
                        else
                        {
                            success = false;
                            errorMessage = ex.Message;
                            response = "";
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches the rethrown 429 as well as anything thrown while handling an error
                // body, so callers see failure through the out values only.
                success = false;
                errorMessage = ex.Message;
                response = "";
            }
            return response;
        }


        /// <summary>
        /// POST counterpart of SendRequest that sends a UTF-8 JSON body and the X-Goog-FieldMask
        /// header; it also never throws, but for HTTP errors other than 403 it returns null instead
        /// of an empty string.
        /// </summary>
        private string SendRequestPost(string url, string XGoogFieldMaskHeader, string requestBody, out bool success, out string errorMessage)
        {
            string response = "";
            try
            {
                try
                {
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls | System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;
                }
                catch (Exception x)
                {
                }
                int retryAttempts = 3;

                while (true)
                {
                    try
                    {
                        // Sets the process-wide protocol to TLS 1.2 only, which stays in effect
                        // for every request in the process until another method or the constructor
                        // widens it again.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;
                        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url.ToString());
                        request.ContentType = "application/json";
                        request.Method = "POST";
                        // Headers must be added before GetRequestStream, because the headers are
                        // sent once the body stream is opened.
                        request.Headers.Add("X-Goog-FieldMask", XGoogFieldMaskHeader);

                        // Write the request body.
                        byte[] bodyData = System.Text.Encoding.UTF8.GetBytes(requestBody);

                        // The stream is closed before GetResponse so the full body is sent first.
                        using (var requestStream = request.GetRequestStream())
                        {
                            requestStream.Write(bodyData, 0, bodyData.Length);
                        }

                        HttpWebResponse webresponse = (HttpWebResponse)request.GetResponse();

                        using (StreamReader streamReader = new StreamReader(webresponse.GetResponseStream()))
                        {
                            success = true;
                            errorMessage = string.Empty;
                            response = streamReader.ReadToEnd();
                            break;
                        }
                    }
                    catch (WebException webex)
                    {
                        success = false;
                        errorMessage = webex.Message;
                        // For 403 the service's JSON message replaces the transport text when it
                        // parses; otherwise webex.Message stays.
                        if (webex.Message == "The remote server returned an error: (403) Forbidden.")
                        {
                            string errorResponse;
                            using (var sr = new StreamReader(webex.Response.GetResponseStream()))
                            {
                                errorResponse = sr.ReadToEnd();
                            }

                            try
                            {
                                var googleError = JsonConvert.DeserializeObject<ApiKeyErrorResponse>(errorResponse);
                                errorMessage = googleError.ServiceError.Message;
                            }
                            catch
                            {
                            }
                        }
                        else
                        {
                            // Other HTTP errors report status code, description and raw body
                            // together, as in "HTTP 400 Bad Request: {...}", and return at once
                            // without a retry.
                            if (webex.Response is HttpWebResponse httpResponse)
                            {
                                using (var sr = new StreamReader(httpResponse.GetResponseStream()))
                                {
                                    string googleError = sr.ReadToEnd();
                                    errorMessage = $"HTTP {(int)httpResponse.StatusCode} {httpResponse.StatusDescription}: {googleError}";
                                }
                                // Returns null here, while the other failure paths return an empty
                                // string; callers rely on success rather than on the value.
                                return (response = null);
                            }
                        }
                        response = "";
                        break;
                    }
                    catch (Exception ex)
                    {
                        // Same three-attempt retry on the exact 429 message as in SendRequest.
                        if (ex.Message == "The remote server returned an error: (429) Too Many Requests.")
                        {
                            if (--retryAttempts == 0)
                                throw;
                            Thread.Sleep(1000);
                        }
                        else
                        {
                            success = false;
                            errorMessage = ex.Message;
                            response = "";
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Final catch-all so no exception escapes; response is reset to an empty string.
                success = false;
                errorMessage = ex.Message;
                response = "";
            }
            return response;
        }


        /// <summary>
        /// GET that decodes the body as an image; it never throws and returns null with success
        /// false on any failure, including a body that is not a valid image.
        /// </summary>
        private Bitmap SendMapRequest(string url, out bool success, out string errorMessage)
        {
            Bitmap response = null;
            try
            {
                try
                {
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls | System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;
                }
                catch (Exception x)
                {
                }
                int retryAttempts = 3;

                while (true)
                {
                    try
                    {
                        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url.ToString());
                        request.ContentType = "application/json";
                        request.Method = "GET";
                        HttpWebResponse webresponse = (HttpWebResponse)request.GetResponse();

                        using (StreamReader streamReader = new StreamReader(webresponse.GetResponseStream()))
                        {
                            success = true;
                            errorMessage = string.Empty;
                            // A copy, which does not need the stream closed at the end of
                            // this block
                            using (Bitmap image = new Bitmap(streamReader.BaseStream))
                                response = new Bitmap(image);
                            break;
                        }
                    }
                    catch (WebException webex)
                    {
                        success = false;
                        errorMessage = webex.Message;
                        // For 403 the JSON error body replaces the transport message when it
                        // parses; a static map error otherwise comes back only as the WebException
                        // text.
                        if (webex.Message == "The remote server returned an error: (403) Forbidden.")
                        {
                            string errorResponse;
                            using (var sr = new StreamReader(webex.Response.GetResponseStream()))
                            {
                                errorResponse = sr.ReadToEnd();
                            }

                            try
                            {
                                var googleError = JsonConvert.DeserializeObject<ApiKeyErrorResponse>(errorResponse);
                                errorMessage = googleError.ServiceError.Message;
                            }
                            catch
                            {

                            }
                        }
                        // Any WebException ends the attempt without retrying and without an image.
                        response = null;
                        break;
                    }
                    catch (Exception ex)
                    {
                        // The same three-attempt, one-second retry applies to the exact 429
                        // message text.
                        if (ex.Message == "The remote server returned an error: (429) Too Many Requests.")
                        {
                            if (--retryAttempts == 0)
                                throw;

                            Thread.Sleep(1000);
                        }
                        else
                        {
                            success = false;
                            errorMessage = ex.Message;
                            response = null;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Also catches a body that GDI+ cannot decode as an image, which the Bitmap
                // constructor reports by throwing.
                success = false;
                errorMessage = ex.Message;
                response = null;
            }
            return response;
        }

        // Helper function to build a directions URL
        private string BuildDirectionsUrl(string origin, string destination, string[] waypoints, bool optimize, string googleApiKey)
        {
            // Each waypoint is escaped on its own and the "|" separators are added afterwards, so
            // ["A B","C"] gives "A%20B|C".
            string waypointsStr = string.Join("|", Array.ConvertAll(waypoints, Uri.EscapeDataString));

            string escapedOrigin = Uri.EscapeDataString(origin);
            string escapedDestination = Uri.EscapeDataString(destination);
            string optimizeSetting = optimize ? "optimize:true|" : "";
            string url = ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/directions/json?origin=", "ZALVARA_GOOGLE_URL") + escapedOrigin +
                         "&destination=" + escapedDestination +
                         "&waypoints=" + optimizeSetting + waypointsStr +
                         "&key=" + googleApiKey;

            return url;
        }

        // Helper function to build the Static Maps URL with directions
        private string BuildStaticMapUrlold(string origin, string destination, string[] waypoints, List<string> polylines, string googleApiKey)
        {
            // Builds a static map URL with a fixed 600x400 size that numbers every given waypoint
            // from 1 between the S and E markers and adds one encoded path per polyline segment.
            string encodedOrigin = Uri.EscapeDataString(origin);
            string encodedDestination = Uri.EscapeDataString(destination);
            string[] encodedWaypoints = Array.ConvertAll(waypoints, Uri.EscapeDataString);

            // Start building the URL with the map's markers for origin and destination
            string mapUrl = ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/staticmap?size=600x400&key=", "ZALVARA_GOOGLE_URL") + googleApiKey;
            mapUrl += "&markers=color:green|label:S|" + encodedOrigin;

            // Add waypoints as markers
            for (int i = 0; i < encodedWaypoints.Length; i++)
            {
                mapUrl += $"&markers=color:blue|label:{i + 1}|{encodedWaypoints[i]}";
            }

            mapUrl += "&markers=color:red|label:E|" + encodedDestination;

            // Add each segment polyline to the map URL
            foreach (var segment in polylines)
            {
                mapUrl += "&path=enc:" + segment;
            }

            return mapUrl;

        }

        /// <summary>
        /// Builds the static map URL used by RoutingMap: green S at the origin, blue markers
        /// numbered from 1 for the inner entries, red E at the destination, and one encoded path
        /// per chunk.
        /// </summary>
        private static string BuildStaticMapUrl(string origin, string destination, string[] waypoints, List<string> encodedPathSegments, string googleApiKey, string mapType, string mapSize)
        {
            string encodedOrigin = Uri.EscapeDataString(origin);
            string encodedDestination = Uri.EscapeDataString(destination);
            string[] encodedWaypoints = Array.ConvertAll(waypoints, Uri.EscapeDataString);

            // Start building the URL with the map's size, type and markers for origin and destination
            string mapUrl = ServiceBase.ServiceUrl("https://maps.googleapis.com/maps/api/staticmap?size=", "ZALVARA_GOOGLE_URL") + mapSize + "&maptype=" + mapType + "&key=" + googleApiKey;
            mapUrl += "&markers=color:green|label:S|" + encodedOrigin;

            // Add waypoints as markers
            for (int i = 1; i < encodedWaypoints.Length - 1; i++)
            {
                // Skips the first and last entries, which are the S and E markers: with
                // ["A","B","C","D"] this adds label 1 at B and label 2 at C.
                mapUrl += $"&markers=color:blue|label:{i}|{encodedWaypoints[i]}";
            }

            mapUrl += "&markers=color:red|label:E|" + encodedDestination;


            // Add each segment polyline to the map URL
            foreach (var segment in encodedPathSegments)
            {
                // Segments arrive already URL-encoded from RoutingMap and are appended unchanged,
                // one path parameter per chunk.
                mapUrl += "&path=enc:" + segment;
            }

            return mapUrl;
        }

        /// <summary>
        /// Plain GET that returns the body text; unlike the other helpers it throws on failure
        /// instead of reporting through out parameters.
        /// </summary>
        private string GetResponseFromUrl(string url)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            {
                // GetResponse already throws WebException for 4xx and 5xx replies, so this check
                // handles the remaining non-200 statuses.
                if (response.StatusCode != HttpStatusCode.OK)
                {
                    throw new ApplicationException("HTTP request failed with status code: " + response.StatusCode);
                }

                using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                {
                    string responseText = reader.ReadToEnd();
                    return responseText;
                }
            }
        }


    }
}

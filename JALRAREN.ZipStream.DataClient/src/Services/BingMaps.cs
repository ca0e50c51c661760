/*
 * Wraps the Bing Maps REST services for geocoding, reverse geocoding, routes, isochrones,
 * snap-to-road and static map images, building every request as a query-string URL that ends with
 * the instance's key. The JSON lookups share one pattern: build the URL, look it up in the
 * process-wide GlobalCachingProvider unless overrideCache is set, otherwise call SendRequest,
 * deserialize into Response, bump the request counter and cache results whose first resource set
 * is non-empty. The image methods skip the cache and SendRequest, check waypoint, pushpin and
 * map-size limits first, and decode the reply into Response.MapImage. Input that breaks a limit
 * comes back as a Response carrying ErrorMessage, while a failed JSON request comes back as null
 * with the out error set.
 */
using System;
using System.Threading;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.IO;
using System.Web;
using JALRAREN.Common.Extensions;
using JALRAREN.Data.Entities.ZipStream.BingMaps;
using Newtonsoft.Json;
using System.Linq;
using JALRAREN.Common.Caching.GlobalCaching;
using JALRAREN.Data.Entities.ZipStream.BingMaps.Enums;
using System.Drawing;

namespace JALRAREN.ZipStream.DataClient.Services
{
    /// <summary>
    /// Each instance keeps its own key, client IP and counter, but every instance reads and fills
    /// the same singleton cache; because the key is part of each URL, the same query made under two
    /// keys is cached as two entries.
    /// </summary>
    public class BingMaps
    {
        /// <summary>
        /// Holds the request most recently built by GetRouteGraphic or GetLocationGraphic; the JSON
        /// paths and key validation use local requests instead.
        /// </summary>
        private HttpWebRequest request;
        private string _bingMapsKey;
        /// <summary>
        /// Sent as the userIp parameter, and only by GetLocationByAddress.
        /// </summary>
        private string _ipAddress;
        /// <summary>
        /// Raised only after a successful SendRequest in the JSON lookups; cache hits, key
        /// validation and image downloads leave it unchanged.
        /// </summary>
        private long _bingMapsRequestCount;

        /// <summary>
        /// Stores the key and client IP used by later calls and enables TLS 1.0, 1.1 and 1.2 before
        /// any request is made.
        /// </summary>
        public BingMaps(string bingMapsKey, string ipAddress)
        {
            _bingMapsKey = bingMapsKey;
            _ipAddress = ipAddress;

            //This is to counter an issue with .NET 4.5 that has been identified.  See more information here:
            //https://support.microsoft.com/en-us/kb/3021631
            //https://social.msdn.microsoft.com/Forums/vstudio/en-US/61b73046-cb36-45cb-b0e7-5f57a75d13ff/problems-with-https-requests-after-upgrading-to-net-45?forum=csharpgeneral
            try
            {
                // SecurityProtocol is a process-wide setting, so this changes every
                // ServicePointManager connection in the process; any exception is swallowed so
                // construction still succeeds.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Cache keys are the full request URLs built by the lookup methods, key parameter
        /// included, so the caller must pass exactly that string to remove an entry.
        /// </summary>
        public void RemoveItem(string key)
        {
            // Call the GlobalCachingProvider Singleton Instance for the item
            GlobalCachingProvider.Instance.RemoveItem(key);
        }

        /// <summary>
        /// Empties the shared cache, which affects every instance and not just this one.
        /// </summary>
        public void ClearGlobalCache()
        {
            // Call the GlobalCachingProvider Singleton Instance for the item
            GlobalCachingProvider.Instance.ClearCache();
        }

        /// <summary>
        /// Later URLs carry the new key, so entries cached under the old key are no longer found by
        /// them.
        /// </summary>
        public void SetUserKey(string bingMapsKey)
        {
            _bingMapsKey = bingMapsKey;
        }

        /// <summary>
        /// Returns the count kept in _bingMapsRequestCount; it is not reset by clearing the cache.
        /// </summary>
        public long BingMapsRequestCount()
        {
            return _bingMapsRequestCount;
        }

        /// <summary>
        /// Tests a key by geocoding a fixed sample address with the key passed in, not the
        /// instance's key, and treats any reply that deserializes without throwing as valid.
        /// Neither the cache nor the request counter is touched.
        /// </summary>
        public bool ValidateBingMapsKey(string bingMapsKey, out string errorMessage)
        {
            try
            {
                StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/v1/Locations", "ZALVARA_BING_URL"));
                url.Append("?query=").Append(Uri.EscapeDataString("1 sample street, anytown, st 00000"));
                // The key is appended without escaping, unlike the query before it.
                url.Append("&key=").Append(bingMapsKey);

                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url.ToString());
                request.ContentType = "application/json";
                request.Method = "GET";

                // For an error status such as 401, GetResponse throws a WebException instead of
                // returning, which is how a rejected key reaches the catch block.
                HttpWebResponse response = (HttpWebResponse)request.GetResponse();
                Response locationResponse = null;

                using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                {
                    string json = streamReader.ReadToEnd();
                    locationResponse = JsonConvert.DeserializeObject<Response>(json);
                }

                errorMessage = "";
                return true;

            }
            catch (Exception e)
            {
                // Only an exception whose message is exactly this text counts as a rejected key;
                // every other failure, including a JSON parse error, gets the connection message.
                if (e.Message == "The remote server returned an error: (401) Unauthorized.")
                    errorMessage = "Bing Maps key entered is not valid!";
                else
                    errorMessage = "We were unable to contact the Bing Maps servers at dev.virtualearth.net. Check your internet connection and that you are not using a proxy network.";

                return false;
            }

        }

        /// <summary>
        /// Geocodes a structured address. Only addressLine is escaped; the other parts go into the
        /// URL as given, and empty parts are still sent, for example
        /// "&amp;locality=&amp;adminDistrict=". The returnedFromCache assignments below change only
        /// the local parameter.
        /// </summary>
        public Response GetLocationByAddress(out string error, bool returnedFromCache = false, string addressLine = "", string locality = "", string adminDistrict = "", string postalCode = "", string countryRegion = "", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            // The base string already ends with "?", so the first parameter is appended without a
            // separator.
            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/v1/Locations?", "ZALVARA_BING_URL"));
            url.Append("addressLine=").Append(Uri.EscapeDataString(addressLine));
            url.Append("&locality=").Append(locality);
            url.Append("&adminDistrict=").Append(adminDistrict);
            url.Append("&postalCode=").Append(postalCode);
            url.Append("&CountryRegion=").Append(countryRegion);
            url.Append("&userIp=").Append(_ipAddress);
            url.Append("&key=").Append(_bingMapsKey);

            // Passing overrideCache skips only this read; a successful result further down is
            // still passed to AddItem under the same URL.
            if (!overrideCache)
            {
                // Get the cached response for the specific item based off the built in url
                var cachedItem = GlobalCachingProvider.Instance.GetItem(url.ToString());

                // Check if we got back a response from the caching provider.
                if (cachedItem != null)
                {
                    // Mark the response as returned from cache
                    returnedFromCache = true;

                    // Return the item pulled from cache
                    return (Response)cachedItem;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;
            Response response = null;

            // SendRequest returns the body text on success, or an empty string with success set to
            // false and the failure text in errorMessage.
            var resp = SendRequest(url.ToString(), out success, out errorMessage);

            if (success)
            {
                // A reply that deserializes to null is still returned, but it is neither cached
                // nor treated as an error.
                response = JsonConvert.DeserializeObject<Response>(resp);
                _bingMapsRequestCount += 1;

                // Results are cached only when the first resource set reports a nonzero
                // EstimatedTotal, so a query that found nothing is sent to the service again next
                // time.
                if (response != null && response.ResourceSets.FirstOrDefault() != null && response.ResourceSets.FirstOrDefault().EstimatedTotal != 0)
                    GlobalCachingProvider.Instance.AddItem(url.ToString(), response);
            }
            else
            {
                // A transport or HTTP failure yields null with the message in error, which callers
                // can tell apart from a Response for an empty result.
                error = errorMessage;
                return null;
            }
            return response;
        }

        /// <summary>
        /// Reverse-geocodes a point placed in the URL path, so latitude "47.6" and longitude
        /// "-122.3" produce "Locations/47.6,-122.3?key=...". Neither value is escaped, and no
        /// userIp is sent.
        /// </summary>
        public Response GetLocationByPoint(out string error, string latitude, string longitude, bool returnedFromCache = false, bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/v1/Locations/", "ZALVARA_BING_URL"));
            url.Append(latitude).Append(",").Append(longitude);
            url.Append("?key=").Append(_bingMapsKey);

            if (!overrideCache)
            {
                // Get the cached response for the specific item based off the built in url
                var cachedItem = GlobalCachingProvider.Instance.GetItem(url.ToString());

                // Check if we got back a response from the caching provider.
                if (cachedItem != null)
                {
                    // Mark the response as returned from cache
                    returnedFromCache = true;

                    // Return the item pulled from cache
                    return (Response)cachedItem;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;
            Response response = null;

            var resp = SendRequest(url.ToString(), out success, out errorMessage);

            if (success)
            {

                response = JsonConvert.DeserializeObject<Response>(resp);
                _bingMapsRequestCount += 1;

                if (response != null && response.ResourceSets.FirstOrDefault() != null && response.ResourceSets.FirstOrDefault().EstimatedTotal != 0)
                    GlobalCachingProvider.Instance.AddItem(url.ToString(), response);
            }
            else
            {
                error = errorMessage;
                return null;
            }
            return response;
        }

        /// <summary>
        /// Geocodes a free-form query, escaped as a whole, so "10 Main St" becomes
        /// "10%20Main%20St". This is the one lookup whose returnedFromCache is an out parameter, so
        /// callers see whether the cache answered.
        /// </summary>
        public Response GetLocationByQuery(out string error, string query, out bool returnedFromCache, bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/v1/Locations", "ZALVARA_BING_URL"));
            url.Append("?query=").Append(Uri.EscapeDataString(query));
            url.Append("&key=").Append(_bingMapsKey);

            if (!overrideCache)
            {
                // Get the cached response for the specific item based off the built in url
                var cachedItem = GlobalCachingProvider.Instance.GetItem(url.ToString());

                // Check if we got back a response from the caching provider.
                if (cachedItem != null)
                {
                    // Mark the response as returned from cache
                    returnedFromCache = true;

                    // Return the item pulled from cache
                    return (Response)cachedItem;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;
            Response response = null;

            var resp = SendRequest(url.ToString(), out success, out errorMessage);

            if (success)
            {

                response = JsonConvert.DeserializeObject<Response>(resp);
                _bingMapsRequestCount += 1;

                if (response != null && response.ResourceSets.FirstOrDefault() != null && response.ResourceSets.FirstOrDefault().EstimatedTotal != 0)
                    GlobalCachingProvider.Instance.AddItem(url.ToString(), response);
            }
            else
            {
                error = errorMessage;
                return null;
            }
            return response;
        }

        /// <summary>
        /// Requests a route between two points. The travel mode picks the path segment, and with
        /// Driving, "A" and "B" the URL reads
        /// "Routes/Driving?wp.0=A&amp;wp.1=B&amp;optmz=...&amp;du=...&amp;key=...".
        /// </summary>
        public Response GetTravelRoute(out string error, string routeStart, string routeEnd, TravelModeType travelMode, OptimizeType optimize, DistanceUnitType distanceUnit, bool returnedFromCache = false, string avoidOptions = "", string transitDateTime = "", TransitTimeType transitTimeMode = TransitTimeType.Departure, bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/V1/Routes/", "ZALVARA_BING_URL"));
            switch (travelMode)
            {
                case TravelModeType.Driving:
                    url.Append("Driving?");
                    break;
                // Transit adds its date and time parameters right after "?" and ends with "&", so
                // the waypoint parameter that follows joins the query the same way it does after
                // "Driving?" or "Walking?".
                case TravelModeType.Transit:
                    url.Append("Transit?");
                    url.Append("dt=").Append(transitDateTime);
                    url.Append("&tt=").Append(transitTimeMode.GetName()).Append("&"); //departure or arrival
                    break;
                case TravelModeType.Walking:
                    url.Append("Walking?");
                    break;
            }
            // HttpUtility.UrlEncode writes spaces as "+", whereas the Uri.EscapeDataString calls
            // in the geocoding methods write "%20".
            url.Append("wp.0=").Append(HttpUtility.UrlEncode(routeStart));
            url.Append("&wp.1=").Append(HttpUtility.UrlEncode(routeEnd));
            url.Append("&optmz=").Append(optimize.GetName());
            url.Append("&du=").Append(distanceUnit.GetName());
            // Avoid options are added only when non-empty and are appended as given, without
            // encoding.
            if (avoidOptions.Length > 0)
                url.Append("&avoid=").Append(avoidOptions);
            url.Append("&key=").Append(_bingMapsKey);

            if (!overrideCache)
            {
                // Get the cached response for the specific item based off the built in url
                var cachedItem = GlobalCachingProvider.Instance.GetItem(url.ToString());

                // Check if we got back a response from the caching provider.
                if (cachedItem != null)
                {
                    // Mark the response as returned from cache
                    returnedFromCache = true;

                    // Return the item pulled from cache
                    return (Response)cachedItem;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;
            Response response = null;

            var resp = SendRequest(url.ToString(), out success, out errorMessage);

            if (success)
            {
                response = JsonConvert.DeserializeObject<Response>(resp);
                _bingMapsRequestCount += 1;

                if (response != null && response.ResourceSets.FirstOrDefault() != null && response.ResourceSets.FirstOrDefault().EstimatedTotal != 0)
                    GlobalCachingProvider.Instance.AddItem(url.ToString(), response);
            }
            else
            {
                error = errorMessage;
                return null;
            }
            return response;
        }

        /// <summary>
        /// Same as GetTravelRoute but for any number of waypoints within the limits. wayPoints is
        /// enumerated by Count() and again by ForEach, so it must yield the same items on each
        /// pass.
        /// </summary>
        public Response GetTravelRouteWP(out string error, IEnumerable<string> wayPoints, TravelModeType travelMode, OptimizeType optimize, DistanceUnitType distanceUnit, bool returnedFromCache = false, string avoidOptions = "", string transitDateTime = "", TransitTimeType transitTimeMode = TransitTimeType.Departure, bool overrideCache = false, bool optimizeWP = false)
        {
            error = "";
            returnedFromCache = false;

            // Transit allows at most 2 waypoints and every mode at most 25; over the limit, a
            // Response with ErrorMessage is returned, error stays empty and nothing is sent.
            if (travelMode == TravelModeType.Transit && wayPoints.Count() > 2)
            {
                return new Response()
                {
                    ErrorMessage = "A maximum of 2 wayPoints is supported for transit travel mode.  Please limit amount of wayPoints and try again."
                };
            }
            else if (wayPoints.Count() > 25)
            {
                return new Response()
                {
                    ErrorMessage = "A maximum of 25 wayPoints is supported for driving and walking travel modes.  Please limit amount of wayPoints and try again."
                };
            }

            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/V1/Routes/", "ZALVARA_BING_URL"));
            switch (travelMode)
            {
                case TravelModeType.Driving:
                    url.Append("Driving?");
                    break;
                case TravelModeType.Transit:
                    url.Append("Transit?");
                    url.Append("dt=").Append(transitDateTime);
                    url.Append("&tt=").Append(transitTimeMode.GetName()).Append("&"); //departure or arrival
                    break;
                case TravelModeType.Walking:
                    url.Append("Walking?");
                    break;
            }
            int loopCount = 0;
            // Each waypoint becomes "wp.N=value&" with N counting from 0, so ["A","B","C"] gives
            // "wp.0=A&wp.1=B&wp.2=C&"; the trailing "&" is why "optmz=" is appended without one.
            wayPoints.ForEach(item =>
            {
                url.Append(string.Format("wp.{0}={1}&", loopCount, HttpUtility.UrlEncode(item.ToString())));
                loopCount += 1;
            });
            url.Append("optmz=").Append(optimize.GetName());
            url.Append("&du=").Append(distanceUnit.GetName());
            // optWp=true is sent only when requested; otherwise the parameter is left out.
            if (optimizeWP)
                url.Append("&optWp=").Append("true");
            if (avoidOptions.Length > 0)
                url.Append("&avoid=").Append(avoidOptions);
            url.Append("&key=").Append(_bingMapsKey);

            if (!overrideCache)
            {
                // Get the cached response for the specific item based off the built in url
                var cachedItem = GlobalCachingProvider.Instance.GetItem(url.ToString());

                // Check if we got back a response from the caching provider.
                if (cachedItem != null)
                {
                    // Mark the response as returned from cache
                    returnedFromCache = true;

                    // Return the item pulled from cache
                    return (Response)cachedItem;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;
            Response response = null;

            var resp = SendRequest(url.ToString(), out success, out errorMessage);

            if (success)
            {

                response = JsonConvert.DeserializeObject<Response>(resp);
                _bingMapsRequestCount += 1;

                if (response != null && response.ResourceSets.FirstOrDefault() != null && response.ResourceSets.FirstOrDefault().EstimatedTotal != 0)
                    GlobalCachingProvider.Instance.AddItem(url.ToString(), response);
            }
            else
            {
                error = errorMessage;
                return null;
            }
            return response;
        }

        /// <summary>
        /// Requests isochrone data for one waypoint. It never reads the cache, but a non-empty
        /// result is still added to it. Missing input returns a Response with ErrorMessage and
        /// leaves error empty.
        /// </summary>
        public Response GetIsochroneData(out string error, string wayPoint, int maxTime, string timeUnit = "second", int maxDistance = 10, string distanceUnit = "kilometer", string dateTime = "", string optimize = "", string travelMode = "driving")
        {
            error = "";
            if (wayPoint.Length == 0)
            {
                return new Response()
                {
                    MapImage = null,
                    ErrorMessage = "A way point is required for isochrone data."
                };
            }
            else if (maxTime == 0)
            {
                return new Response()
                {
                    MapImage = null,
                    ErrorMessage = "A maxmimum travel time is required for isochrone data."
                };
            }
            // maxDistance must be nonzero only for driving or walking, compared without regard to
            // case; for any other mode a zero distance passes and is sent as "maxDistance=0".
            if (travelMode.ToLower() == "driving" || travelMode.ToLower() == "walking")
            {
                if (maxDistance == 0)
                {
                    return new Response()
                    {
                        MapImage = null,
                        ErrorMessage = "A maximum distance is required for both driving and walking modes."
                    };
                }
            }
            // An empty optimize value is left empty and sent as "optimize="; a non-empty unknown
            // one such as "fastest" becomes "time", while a known one such as "Distance" keeps its
            // own casing because only the lowercased copy is compared.
            if (optimize.Length != 0)
            {
                if (optimize.ToLower() != "distance" && optimize.ToLower() != "time" && optimize.ToLower() != "timewithtraffic")
                    optimize = "time";
            }

            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/v1/Routes/Isochrones", "ZALVARA_BING_URL"));
            // The waypoint, units, dateTime and optimize values are appended without encoding, and
            // dateTime is sent even when empty.
            url.Append("?waypoint=").Append(wayPoint);
            url.Append("&maxTime=").Append(maxTime);
            url.Append("&timeUnit=").Append(timeUnit);
            url.Append("&maxDistance=").Append(maxDistance);
            url.Append("&distanceUnit=").Append(distanceUnit);
            url.Append("&dateTime=").Append(dateTime);
            url.Append("&optimize=").Append(optimize);
            url.Append("&key=").Append(_bingMapsKey);

            bool success = false;
            string errorMessage = string.Empty;
            Response response = null;

            var resp = SendRequest(url.ToString(), out success, out errorMessage);

            if (success)
            {

                response = JsonConvert.DeserializeObject<Response>(resp);
                _bingMapsRequestCount += 1;

                if (response != null && response.ResourceSets.FirstOrDefault() != null && response.ResourceSets.FirstOrDefault().EstimatedTotal != 0)
                    GlobalCachingProvider.Instance.AddItem(url.ToString(), response);
            }
            else
            {
                error = errorMessage;
                return null;
            }
            return response;
        }

        /// <summary>
        /// Snaps a list of points to roads using the same waypoint limits as GetTravelRouteWP.
        /// Driving and Walking add a travelMode parameter; Transit adds none.
        /// </summary>
        public Response GetSnapToRoad(out string error, IEnumerable<string> wayPoints, TravelModeType travelMode, bool returnedFromCache = false, bool interpolate = false, bool includeSpeedLimit = false, bool includeTruckSpeedLimit = false, string speedUnit = "kph", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            if (travelMode == TravelModeType.Transit && wayPoints.Count() > 2)
            {
                return new Response()
                {
                    ErrorMessage = "A maximum of 2 wayPoints is supported for transit travel mode.  Please limit amount of wayPoints and try again."
                };
            }
            else if (wayPoints.Count() > 25)
            {
                return new Response()
                {
                    ErrorMessage = "A maximum of 25 wayPoints is supported for driving and walking travel modes.  Please limit amount of wayPoints and try again."
                };
            }

            StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/V1/Routes/SnapToRoad?", "ZALVARA_BING_URL"));
            switch (travelMode)
            {
                case TravelModeType.Driving:
                    url.Append("travelMode=driving&");
                    break;
                case TravelModeType.Walking:
                    url.Append("travelMode=walking&");
                    break;
            }
            int loopCount = 0;
            wayPoints.ForEach(item =>
            {
                // Points are joined by ";" into a single points parameter without encoding, so
                // ["47.1,-122.1","47.2,-122.2"] gives "points=47.1,-122.1;47.2,-122.2".
                url.Append(string.Format(loopCount == 0 ? "points={0}" : ";{0}", item.ToString()));
                loopCount += 1;
            });
            // Appending a bool writes bool.ToString(), so the flags go out as "True" or "False".
            url.Append("&interpolate=").Append(interpolate);
            url.Append("&includeSpeedLimit=").Append(includeSpeedLimit);
            url.Append("&includeTruckSpeedLimit=").Append(includeTruckSpeedLimit);
            url.Append("&speedUnit=").Append(speedUnit);
            url.Append("&key=").Append(_bingMapsKey);

            if (!overrideCache)
            {
                // Get the cached response for the specific item based off the built in url
                var cachedItem = GlobalCachingProvider.Instance.GetItem(url.ToString());

                // Check if we got back a response from the caching provider.
                if (cachedItem != null)
                {
                    // Mark the response as returned from cache
                    returnedFromCache = true;

                    // Return the item pulled from cache
                    return (Response)cachedItem;
                }
            }

            bool success = false;
            string errorMessage = string.Empty;
            Response response = null;

            var resp = SendRequest(url.ToString(), out success, out errorMessage);

            if (success)
            {

                response = JsonConvert.DeserializeObject<Response>(resp);
                _bingMapsRequestCount += 1;

                if (response != null && response.ResourceSets.FirstOrDefault() != null && response.ResourceSets.FirstOrDefault().EstimatedTotal != 0)
                    GlobalCachingProvider.Instance.AddItem(url.ToString(), response);
            }
            else
            {
                error = errorMessage;
                return null;
            }
            return response;
        }

        /// <summary>
        /// Downloads a static route image. Checks run in order: more than 25 waypoints, fewer than
        /// 2, more than 18 pushpins, then map size; the first failed check returns a Response with
        /// ErrorMessage. The download does not go through SendRequest, so there is no 429 retry,
        /// and a network or HTTP error throws to the caller.
        /// </summary>
        public Response GetRouteGraphic(ImagerySetType imagerySet, IEnumerable<string> wayPoints, TravelModeType travelMode, OptimizeType optimize, string mapSize = "350,350", string avoidOptions = "", string transitDateTime = "", bool showTrafficOverlay = false, TransitTimeType transitTimeMode = TransitTimeType.Departure, IEnumerable<string> pushPins = null)
        {
            if (wayPoints.Count() > 25)
            {
                return new Response()
                {
                    MapImage = null,
                    ErrorMessage = "A maximum of 25 wayPoints is supported for driving and walking travel modes.  Please limit amount of wayPoints and try again."
                };
            }
            else if (wayPoints.Count() < 2)
            {
                return new Response()
                {
                    MapImage = null,
                    ErrorMessage = "A minimum of 2 wayPoints is required to download route graphics."
                };
            }
            else if (pushPins != null && pushPins.Count() > 18)
            {
                return new Response()
                {
                    MapImage = null,
                    ErrorMessage = "A maximum of 18 push pins is supported.  Please limit amount of push pins and try again."
                };
            }
            else
            {
                // mapSize is "width,height", each part parsed with ToInt32; width must be 80 to
                // 2000 and height 80 to 1500, so "350,350" passes and "50,300" fails on width. An
                // empty mapSize skips the checks and is still sent as "ms=".
                if (mapSize.Length > 0)
                {
                    if (!mapSize.Contains(","))
                    {
                        return new Response()
                        {
                            MapImage = null,
                            ErrorMessage = "Invalid map size provided.  Please try again."
                        };
                    }
                    else
                    {
                        var sizeParts = mapSize.Split(',');

                        if (sizeParts[0].ToInt32() < 80 || sizeParts[0].ToInt32() > 2000)
                        {
                            return new Response()
                            {
                                MapImage = null,
                                ErrorMessage = "Invalid map size provided.  Please ensure width value is between 80 and 2000 and try again."
                            };
                        }
                        if (sizeParts[1].ToInt32() < 80 || sizeParts[1].ToInt32() > 1500)
                        {
                            return new Response()
                            {
                                MapImage = null,
                                ErrorMessage = "Invalid map size provided.  Please ensure height value is between 80 and 1500 and try again."
                            };
                        }
                    }
                }

                StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/v1/Imagery/Map/", "ZALVARA_BING_URL"));
                url.Append(imagerySet.GetName()).Append("/");
                url.Append("Routes/");
                switch (travelMode)
                {
                    case TravelModeType.Driving:
                        url.Append("Driving?");
                        break;
                    case TravelModeType.Transit:
                        url.Append("Transit?");
                        url.Append("dt=").Append(transitDateTime);
                        url.Append("&tt=").Append(transitTimeMode.GetName()).Append("&"); //departure or arrival
                        break;
                    case TravelModeType.Walking:
                        url.Append("Walking?");
                        break;
                }
                int loopCount = 0;
                int wpCount = 0;
                wayPoints.ForEach(item =>
                {
                    wpCount = loopCount + 1;
                    // Each waypoint is followed by ";1;" and its one-based position, so "A" then
                    // "B" become "wp.0=A;1;1&wp.1=B;1;2&".
                    url.Append(string.Format("wp.{0}={1};1;" + wpCount + "&", loopCount, HttpUtility.UrlEncode(item.ToString())));
                    loopCount += 1;
                });
                if (pushPins != null)
                {
                    // Pushpins are added in order, each as "pp=value&" with the value URL-encoded,
                    // before the optimize parameter.
                    loopCount = 0;
                    pushPins.ForEach(item =>
                    {
                        url.Append(string.Format("pp={0}&", HttpUtility.UrlEncode(item.ToString())));
                        loopCount += 1;
                    });
                }
                url.Append("optmz=").Append(optimize.GetName());
                url.Append("&ms=").Append(mapSize);
                if (avoidOptions.Length > 0)
                    url.Append("&avoid=").Append(avoidOptions);
                if (showTrafficOverlay)
                    url.Append("&ml=TrafficFlow");
                url.Append("&key=").Append(_bingMapsKey);

                // Kept in the request field, replacing any earlier request.
                request = (HttpWebRequest)WebRequest.Create(url.ToString());
                request.ContentType = "application/json";
                request.Method = "GET";

                // The bitmap is decoded from the response stream, which is closed when the using
                // block ends, so a copy that does not need the stream is returned.
                HttpWebResponse httpResponse = (HttpWebResponse)request.GetResponse();
                Response response = new Response();

                using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
                using (Bitmap image = new Bitmap(streamReader.BaseStream))
                {
                    response.MapImage = new Bitmap(image);
                }

                return response;
            }
        }

        /// <summary>
        /// Downloads a static map image with up to 100 pushpins. More than 18 pins are posted in
        /// the request body; 18 or fewer go in the query string of a GET. Either way no cache,
        /// counter or retry is involved, and request errors throw to the caller.
        /// </summary>
        public Response GetLocationGraphic(ImagerySetType imagerySet, string centerPoint, int zoomLevel, string mapSize = "350,350", bool showTrafficOverlay = false, IEnumerable<string> pushPins = null)
        {
            if (pushPins != null && pushPins.Count() > 100)
            {
                return new Response()
                {
                    MapImage = null,
                    ErrorMessage = "A maximum of 100 push pins is supported.  Please limit amount of push pins and try again."
                };
            }
            else
            {
                if (mapSize.Length > 0)
                {
                    if (!mapSize.Contains(","))
                    {
                        return new Response()
                        {
                            MapImage = null,
                            ErrorMessage = "Invalid map size provided.  Please try again."
                        };
                    }
                    else
                    {
                        var sizeParts = mapSize.Split(',');

                        if (sizeParts[0].ToInt32() < 80 || sizeParts[0].ToInt32() > 2000)
                        {
                            return new Response()
                            {
                                MapImage = null,
                                ErrorMessage = "Invalid map size provided.  Please ensure width value is between 80 and 2000 and try again."
                            };
                        }
                        if (sizeParts[1].ToInt32() < 80 || sizeParts[1].ToInt32() > 1500)
                        {
                            return new Response()
                            {
                                MapImage = null,
                                ErrorMessage = "Invalid map size provided.  Please ensure height value is between 80 and 1500 and try again."
                            };
                        }
                    }
                }

                Response response = new Response();

                StringBuilder url = new StringBuilder(ServiceBase.ServiceUrl("https://dev.virtualearth.net/REST/v1/Imagery/Map/", "ZALVARA_BING_URL"));
                url.Append(imagerySet.GetName()).Append("/");
                // The pin count alone picks the transport: 19 pins take this POST branch and 18
                // take the GET branch.
                if (pushPins != null && pushPins.Count() > 18)
                {
                    url.Append("?key=").Append(_bingMapsKey);
                    url.Append("&ms=").Append(mapSize);
                    url.Append("&dcl=1");
                    if (showTrafficOverlay)
                        url.Append("&ml=TrafficFlow");

                    StringBuilder body = new StringBuilder();
                    int loopCount = 0;
                    if (pushPins != null)
                    {
                        loopCount = 0;
                        pushPins.ForEach(item =>
                        {
                            body.Append(string.Format("pp={0}&", HttpUtility.UrlEncode(item.ToString())));
                            loopCount += 1;
                        });
                    }
                    // The trailing "&" is trimmed and CRLF appended, so pins "a" and "b" give the
                    // body "pp=a&pp=b\r\n".
                    var newBody = body.ToString().TrimEnd(new char[] { '&' });
                    newBody += "\r\n";

                    request = (HttpWebRequest)WebRequest.Create(url.ToString());
                    request.ContentType = "application/json";
                    request.Method = "POST";
                    UTF8Encoding encoding = new UTF8Encoding();
                    byte[] bytes = encoding.GetBytes(newBody);
                    // ContentLength must be set before GetRequestStream is called, and it is the
                    // UTF-8 byte count, which exceeds the character count if a pin has non-ASCII
                    // text.
                    request.ContentLength = bytes.Length;
                    using (Stream outputStream = request.GetRequestStream())
                    {
                        outputStream.Write(bytes, 0, bytes.Length);
                    }

                    // The response is awaited, so MapImage is set before the method returns. The
                    // bitmap returned is a copy that does not need the closed response stream.
                    using (HttpWebResponse httpResponse = (HttpWebResponse)request.GetResponse())
                    using (Bitmap image = new Bitmap(httpResponse.GetResponseStream()))
                    {
                        response.MapImage = new Bitmap(image);
                    }
                   
                }
                else
                {
                    // Pins are appended right after "?" and each ends with "&", so two pins give
                    // "?pp=a&pp=b&&ms=350,350" and no pins give "?&ms=350,350".
                    url.Append("?");
                    int loopCount = 0;
                    if (pushPins != null)
                    {
                        loopCount = 0;
                        pushPins.ForEach(item =>
                        {
                            url.Append(string.Format("pp={0}&", HttpUtility.UrlEncode(item.ToString())));
                            loopCount += 1;
                        });
                    }
                    url.Append("&ms=").Append(mapSize);
                    if (showTrafficOverlay)
                        url.Append("&ml=TrafficFlow");
                    url.Append("&key=").Append(_bingMapsKey);
                    // dcl=1 is sent in both the GET and POST forms of this request.
                    url.Append("&dcl=1");


                    request = (HttpWebRequest)WebRequest.Create(url.ToString());
                    request.ContentType = "application/json";
                    request.Method = "GET";

                   

                    HttpWebResponse httpResponse = (HttpWebResponse)request.GetResponse();
                    

                    using (StreamReader streamReader = new StreamReader(httpResponse.GetResponseStream()))
                    using (Bitmap image = new Bitmap(streamReader.BaseStream))
                    {
                        response.MapImage = new Bitmap(image);
                    }
                }

                return response;
            }
        }


        /// <summary>
        /// Performs one GET and returns the body text, never throwing: a 429 reply is retried after
        /// a one-second pause, any other failure returns an empty string with success false and the
        /// exception message. With 429 three times running, retryCount goes 3 to 2 with a pause, 2
        /// to 1 with a pause, then 1 to 0 and the rethrow reaches the outer catch, so the caller
        /// gets the 429 message after about two seconds of waiting.
        /// </summary>
        private string SendRequest(string url, out bool success, out string errorMessage)
        {
            try
            {
                try
                {
                    // Sets the same process-wide protocol flags as the constructor on every call,
                    // with any exception ignored.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
                }
                catch (Exception)
                { }


                // try up to 3 times, in case we hit "Too Many Requests" (429) code
                int retryCount = 3;
                while (true)
                {
                    try
                    {
                        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url.ToString());
                        request.ContentType = "application/json";
                        request.Method = "GET";

                        // An HTTP error status arrives as an exception from GetResponse, which is
                        // why the 429 case is recognized in the catch block by its message text.
                        HttpWebResponse response = (HttpWebResponse)request.GetResponse();
                        using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                        {
                            // If ReadToEnd throws after success is set, the catch below overwrites
                            // success and errorMessage, so the out values always describe the
                            // final result.
                            success = true;
                            errorMessage = string.Empty;
                            var result = streamReader.ReadToEnd();
                            return result;
                        }
                    }
                    catch (Exception ex)
                    {
                        if (ex.Message == "The remote server returned an error: (429) Too Many Requests.")
                        {
                            // The pre-decrement means three attempts in all; the rethrow on the
                            // last one is caught by the outer handler rather than leaving the
                            // method.
                            if (--retryCount == 0)
                                throw;
                            else
                                Thread.Sleep(1000);
                        }
                        else
                        {
                            // Any exception other than this exact 429 message, including timeouts
                            // and other HTTP statuses, ends the loop at once with no retry.
                            success = false;
                            errorMessage = ex.Message;
                            return "";
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Reached only through the rethrow after the retries are used up, so errorMessage
                // here is the 429 message.
                success = false;
                errorMessage = e.Message;
                return "";
            }
        }


    }
}

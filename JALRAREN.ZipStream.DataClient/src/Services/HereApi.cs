/*
 * Wraps the HERE geocoding, routing and map-image web services in synchronous calls that return a
 * result object or Bitmap, or null with an error text in an out parameter. Each public call builds
 * the complete request URL and returns a hit from the shared GlobalCachingProvider under that URL
 * unless overrideCache is set. Otherwise it sends the URL through SendRequest or SendMapRequest
 * and caches the result under the same URL. Routing and map calls can first resolve zip codes,
 * coordinate text or addresses into latitude,longitude pairs. Oversized route polylines become
 * "{TOO-LARGE}", which RoutingMap answers with waypoint markers.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using JALRAREN.Data.Entities.ZipStream.HERE;
using Newtonsoft.Json;
using JALRAREN.Common.Caching.GlobalCaching;
using System.Globalization;
using System.Threading;
using JALRAREN.Common.Extensions;

namespace JALRAREN.ZipStream.DataClient.Services
{
    /// <summary>
    /// One instance holds the API key, a database helper for zip lookups and a running count of
    /// service calls. Cached results live in the static GlobalCachingProvider.Instance, so separate
    /// HereApi objects read and write the same entries.
    /// </summary>
    public class HereApi
    {
        private HttpWebRequest request;
        /// <summary>
        /// Runs the SELECT that maps a zip code to latitude and longitude when a routing or map
        /// call is asked to geocode numeric input.
        /// </summary>
        private FeedManager feedManager;
        /// <summary>
        /// Appended as the apikey query parameter of every request built here except
        /// ValidateHereApiKey, which takes its own key. Because it sits inside the URL, it is also
        /// part of each cache key.
        /// </summary>
        private string _hereApiKey;
        private string _ipAddress;
        /// <summary>
        /// Incremented by each successful service response that is not served from the cache. This
        /// includes the GeoCodeHere calls that routing and map methods make internally, so one
        /// routed call can add more than one.
        /// </summary>
        private long _hereDataRequestCount;

        #region Constructor
        /// <summary>
        /// Stores the key and address, creates the FeedManager used for zip lookups and widens the
        /// allowed TLS versions before any request is made.
        /// </summary>
        public HereApi(string hereApiKey, string ipAddress)
        {
            _hereApiKey = hereApiKey;
            _ipAddress = ipAddress;

            feedManager = new FeedManager();

            //*************
            // Ensure we can contact HERE Api service from .NET v4.6.1
            //*************
            try
            {
                // ServicePointManager.SecurityProtocol is a static setting, so this changes the
                // protocols for other HttpWebRequest connections in the process too. SendRequest
                // and SendMapRequest set it again before each call. A failure to set it is
                // ignored, and requests proceed with the previous value.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls |
                                                       SecurityProtocolType.Tls11 |
                                                       SecurityProtocolType.Tls12;
            }
            catch (Exception)
            {
                // Swallow exception
            }
        }
        #endregion

        #region RemoveItem
        /// <summary>
        /// Drops one entry from the shared cache. Entries written by this class are keyed by their
        /// full request URL, apikey included, so that exact string is needed to evict a stored
        /// result.
        /// </summary>
        public void RemoveItem(string key)
        {
            GlobalCachingProvider.Instance.RemoveItem(key);
        }
        #endregion

        #region ClearGlobalCache
        /// <summary>
        /// Empties the shared cache provider entirely, so later calls to any method here go back to
        /// the service until their results are cached again.
        /// </summary>
        public void ClearGlobalCache()
        {
            GlobalCachingProvider.Instance.ClearCache();
        }
        #endregion

        #region SetUserKey
        /// <summary>
        /// Replaces the key for later requests. Since the key is inside every cache key, results
        /// cached under the previous key are not found afterwards, but they stay in the cache until
        /// removed.
        /// </summary>
        public void SetUserKey(string hereApiKey)
        {
            _hereApiKey = hereApiKey;
        }
        #endregion

        #region HereDataRequestCount
        /// <summary>
        /// Returns the running total kept in _hereDataRequestCount; nothing in this class ever
        /// resets it.
        /// </summary>
        public long HereDataRequestCount()
        {
            return _hereDataRequestCount;
        }
        #endregion

        #region ValidateHereApiKey
        /// <summary>
        /// Checks a key by sending one geocode request for a fixed sample address with that key,
        /// and treats any response that arrives without an exception as valid. The key is not
        /// stored, nothing is cached and the request count is unchanged, so SetUserKey is still
        /// needed before using the key.
        /// </summary>
        public bool ValidateHereApiKey(string hereApiKey, out string errorMessage)
        {
            try
            {
                // Uses the same base URL lookup as GeoCodeHere with a fixed sample address, so the
                // key is the only part that varies between validations.
                StringBuilder sb = new StringBuilder(ServiceBase.ServiceUrl("https://geocode.search.hereapi.com/v1/geocode", "ZALVARA_HERE_URL"));
                sb.Append("?q=").Append(Uri.EscapeDataString("100 sample street, exampleville, zz 00000"));
                sb.Append("&apikey=").Append(hereApiKey);

                HttpWebRequest request = (HttpWebRequest)HttpWebRequest.Create(sb.ToString());
                request.ContentType = "application/json";
                request.Method = "GET";

                // HttpWebRequest.GetResponse throws a WebException for error status codes such as
                // 401, which is how an invalid key reaches the catch block below.
                var response = (HttpWebResponse)request.GetResponse();

                GeocodeResponse geocodeResponse = null;
                using (var sr = new StreamReader(response.GetResponseStream()))
                {
                    var body = sr.ReadToEnd();
                    geocodeResponse = JsonConvert.DeserializeObject<GeocodeResponse>(body);
                }

                errorMessage = "";
                return true;
            }
            catch (Exception ex)
            {
                // Only an exception whose message is exactly this text is reported as a bad key. A
                // timeout, DNS failure, differently worded message or any other error gets the
                // connection message instead.
                if (ex.Message == "The remote server returned an error: (401) Unauthorized.")
                    errorMessage = "Here Api key entered is not valid!";
                else
                    errorMessage = "We were unable to contact the Here API servers at hereapi.com. Check your internet connection and that you are not using a proxy network.";

                return false;
            }
        }
        #endregion

        #region GeoCodeHere
        /// <summary>
        /// Geocodes a structured address and returns the first match, or null with error set. The
        /// address is required; city, state, zip code and country are optional parts joined after
        /// it. The result is served from, or stored in, the shared cache under the full request
        /// URL.
        /// </summary>
        public GeocodeResponse GeoCodeHere(out string error, out bool returnedFromCache, string address = "", string city = "", string state = "", string zipCode = "", string country = "", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            // An empty address stops here before any URL is built, so no request or cache lookup
            // happens.
            if (StringExtensions.IsNullOrEmpty(address))
            {
                error = "Address Required";
                return null;
            }

            StringBuilder sb = new StringBuilder();
            // When IsInteger holds for the input, it is treated as a zip code and gets ",us"
            // appended, after four-character values go through Prepend with "0". So an input
            // "90210" accepted by IsInteger becomes "90210,us", while "1 Main St" is only trimmed.
            if (address.IsInteger())
            {
                if (address.Length == 4)
                    address = address.Prepend("0");

                sb.Append(string.Format("{0},us", address.Trim()));
            }
            else
            {
                sb.Append(address.Trim());
            }

            // Optional parts are appended in the fixed order city, state, zip code, country, each
            // trimmed and after a comma, and empty ones are skipped. For example, address "1 Main
            // St" with city "Springfield" and state "IL" gives "1 Main St,Springfield,IL".
            StringBuilder sb2 = new StringBuilder();
            sb2.Append(sb.ToString());

            if (!city.IsNullOrEmpty())
                sb2.Append(",").Append(city.Trim());

            if (!state.IsNullOrEmpty())
                sb2.Append(",").Append(state.Trim());

            if (!zipCode.IsNullOrEmpty())
                sb2.Append(",").Append(zipCode.Trim());

            if (!country.IsNullOrEmpty())
                sb2.Append(",").Append(country.Trim());

            // Construct API query URL
            StringBuilder sb3 = new StringBuilder(ServiceBase.ServiceUrl("https://geocode.search.hereapi.com/v1/geocode", "ZALVARA_HERE_URL"));
            // The whole joined text is escaped as one value, so its commas and spaces become %2C
            // and %20 inside q.
            sb3.Append("?q=").Append(Uri.EscapeDataString(sb2.ToString()));
            sb3.Append("&apikey=").Append(_hereApiKey);


            // Make sure to override cache
            if (!overrideCache)
            {
                // Check if result is in cache
                var cacheResult = GlobalCachingProvider.Instance.GetItem(sb3.ToString());
                // A non-null cache entry is cast to GeocodeResponse and returned as is, with
                // returnedFromCache set; neither the service nor the counter is touched.
                if (cacheResult != null)
                {
                    returnedFromCache = true;
                    return (GeocodeResponse)cacheResult;
                }
            }

            bool hereApiSuccess = false;
            string hereApiErrorMessage = String.Empty;
            var response = new GeocodeResponse();

            // Submit query to API
            string body = SendRequest(sb3.ToString(), out hereApiSuccess, out hereApiErrorMessage);

            // A failed request returns null below with SendRequest's error message. Nothing is
            // cached for it, so the same call reaches the service again next time.
            if (hereApiSuccess)
            {
                var hereResponse = JsonConvert.DeserializeObject<Geocode>(body);
                // Zero items means the service answered but found no match; this returns null
                // without caching or counting.
                if (hereResponse.Items.Count == 0)
                {
                    error = "Invalid Address or Point"; return null;
                }

                // Only the first item is used. Its coordinates are written with the invariant
                // culture, so they carry a dot decimal separator when routing and map methods put
                // them into URLs or parse them.
                response.BestMatch = hereResponse.Items[0].Address.Label;
                response.Latitude = hereResponse.Items[0].Position.Lat.ToString(CultureInfo.InvariantCulture);
                response.Longitude = hereResponse.Items[0].Position.Lng.ToString(CultureInfo.InvariantCulture);
                // House number and street are joined by one space, so a match without a house
                // number yields a street with a leading space.
                response.Street = string.Format("{0} {1}", hereResponse.Items[0].Address.HouseNumber, hereResponse.Items[0].Address.Street);
                response.City = hereResponse.Items[0].Address.City;
                response.State = hereResponse.Items[0].Address.State;
                response.Zip = hereResponse.Items[0].Address.PostalCode;
                response.County = hereResponse.Items[0].Address.County;
                response.District = hereResponse.Items[0].Address.District;
                response.Country = hereResponse.Items[0].Address.CountryName;
                response.Confidence = hereResponse.Items[0].Scoring.QueryScore.ToString();

                // Counting and caching happen only after a successful parse with at least one
                // item, so an empty or failed answer is retried on the next call.
                _hereDataRequestCount++;

                // Save to local cache for future reference
                GlobalCachingProvider.Instance.AddItem(sb3.ToString(), response);
            }
            else
            {
                error = hereApiErrorMessage;
                return null;
            }

            return response;
        }
        /// <summary>
        /// Geocodes one free-text query without the separate city, state, zip code and country
        /// parts, applying the same ",us" handling to numeric input. A call here and a GeoCodeHere
        /// call with only the same address build identical URLs, so they share a cache entry.
        /// </summary>
        public GeocodeResponse GeoCodeHereSingle(out string error, out bool returnedFromCache, string query = "", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            if (StringExtensions.IsNullOrEmpty(query))
            {
                error = "Query Required";
                return null;
            }

            StringBuilder sb = new StringBuilder();
            if (query.IsInteger())
            {
                if (query.Length == 4)
                    query = query.Prepend("0");

                sb.Append(string.Format("{0},us", query.Trim()));
            }
            else
            {
                sb.Append(query.Trim());
            }

            // Construct API query URL
            StringBuilder sb2 = new StringBuilder(ServiceBase.ServiceUrl("https://geocode.search.hereapi.com/v1/geocode", "ZALVARA_HERE_URL"));
            sb2.Append("?q=").Append(Uri.EscapeDataString(sb.ToString()));
            sb2.Append("&apikey=").Append(_hereApiKey);

            // Make sure to override cache
            if (!overrideCache)
            {
                // Check if result is in cache
                var cacheResult = GlobalCachingProvider.Instance.GetItem(sb2.ToString());
                if (cacheResult != null)
                {
                    returnedFromCache = true;
                    return (GeocodeResponse)cacheResult;
                }
            }

            bool hereApiSuccess = false;
            string hereApiErrorMessage = String.Empty;
            var response = new GeocodeResponse();

            // Submit query to API
            string body = SendRequest(sb2.ToString(), out hereApiSuccess, out hereApiErrorMessage);
            if (hereApiSuccess)
            {
                // As in GeoCodeHere, an empty item list ends with null, and nothing is cached or
                // counted.
                var hereResponse = JsonConvert.DeserializeObject<Geocode>(body);
                if (hereResponse.Items.Count == 0)
                {
                    error = "Invalid Address or Point"; return null;
                }

                response.BestMatch = hereResponse.Items[0].Address.Label;
                response.Latitude = hereResponse.Items[0].Position.Lat.ToString();
                response.Longitude = hereResponse.Items[0].Position.Lng.ToString();
                response.Street = string.Format("{0} {1}", hereResponse.Items[0].Address.HouseNumber, hereResponse.Items[0].Address.Street);
                response.City = hereResponse.Items[0].Address.City;
                response.State = hereResponse.Items[0].Address.State;
                response.Zip = hereResponse.Items[0].Address.PostalCode;
                response.County = hereResponse.Items[0].Address.County;
                response.District = hereResponse.Items[0].Address.District;
                response.Country = hereResponse.Items[0].Address.CountryName;
                response.Confidence = hereResponse.Items[0].Scoring.QueryScore.ToString();

                _hereDataRequestCount++;

                // Save to local cache for future reference
                GlobalCachingProvider.Instance.AddItem(sb2.ToString(), response);
            }
            else
            {
                error = hereApiErrorMessage;
                return null;
            }

            return response;
        }
        /// <summary>
        /// Looks up the address at a point given as latitude and longitude strings and returns the
        /// first item, or null with error set; both values are required.
        /// </summary>
        public GeocodeResponse GeoCodeHereReverse(out string error, out bool returnedFromCache, string latitude = "", string longitude = "", bool overrideCache = false)
        {
            error = "";
            returnedFromCache = false;

            if (StringExtensions.IsNullOrEmpty(latitude))
            {
                error = "Latitude Required";
                return null;
            }

            if (StringExtensions.IsNullOrEmpty(longitude))
            {
                error = "Longitude Required";
                return null;
            }

            // Construct API query URL
            StringBuilder sb = new StringBuilder(ServiceBase.ServiceUrl("https://geocode.search.hereapi.com/v1/revgeocode", "ZALVARA_HERE_URL"));
            // Each value is escaped separately and the comma between them is left as is, so
            // latitude "40.7" and longitude "-74.0" give at=40.7,-74.0. The strings are not
            // checked for being numbers here.
            sb.Append("?at=").Append(string.Format("{0},{1}", Uri.EscapeDataString(latitude), Uri.EscapeDataString(longitude)));
            sb.Append("&apikey=").Append(_hereApiKey);

            // Make sure to override cache
            if (!overrideCache)
            {
                // Check if result is in cache
                var cacheResult = GlobalCachingProvider.Instance.GetItem(sb.ToString());
                if (cacheResult != null)
                {
                    returnedFromCache = true;
                    return (GeocodeResponse)cacheResult;
                }
            }

            bool hereApiSuccess = false;
            string hereApiErrorMessage = String.Empty;
            var response = new GeocodeResponse();

            // Submit query to API
            string body = SendRequest(sb.ToString(), out hereApiSuccess, out hereApiErrorMessage);
            if (hereApiSuccess)
            {
                var hereResponse = JsonConvert.DeserializeObject<Geocode>(body);
                if (hereResponse.Items.Count == 0)
                {
                    error = "Invalid Address or Point"; return null;
                }

                response.BestMatch = hereResponse.Items[0].Address.Label;
                response.Latitude = hereResponse.Items[0].Position.Lat.ToString();
                response.Longitude = hereResponse.Items[0].Position.Lng.ToString();
                response.Street = string.Format("{0} {1}", hereResponse.Items[0].Address.HouseNumber, hereResponse.Items[0].Address.Street);
                response.City = hereResponse.Items[0].Address.City;
                response.State = hereResponse.Items[0].Address.State;
                response.Zip = hereResponse.Items[0].Address.PostalCode;
                response.County = hereResponse.Items[0].Address.County;
                response.District = hereResponse.Items[0].Address.District;
                response.Country = hereResponse.Items[0].Address.CountryName;
                // Reverse lookups carry no query score here, so Confidence is set to the fixed
                // text "N/A".
                response.Confidence = "N/A";

                _hereDataRequestCount++;

                // Save to local cache for future reference
                GlobalCachingProvider.Instance.AddItem(sb.ToString(), response);
            }
            else
            {
                error = hereApiErrorMessage;
                return null;
            }

            return response;
        }
        #endregion

        #region GetRoute
        /// <summary>
        /// Plans a route between two points and returns the summed distance and duration, combined
        /// actions, pass-through points and polyline, or null with error set. With geocode set,
        /// origin and destination may be zip codes, "lat,lng" text or addresses, and they are
        /// turned into coordinates first. Without it, they go into the URL unchanged.
        /// </summary>
        public RouteResponse RouteHere(out string error, out bool returnedFromCache, string localDatabase = "JALRARENZipCodePremium",
            string origin = "", string destination = "", string transportMode = "car", string routingMode = "fast",
            bool geocode = false, bool overrideCache = false, bool metric = false, string avoidances = "", string departureTime = "any")
        {
            // avoidances="controlledAccess", "difficultTurns", "dirtRoads", "ferry", "minimiseDiversion", "motorway", "parking", "seasonalClosure",
            //              "shortDistance", "tollroad", "tunnel", "uTurns"

            error = "";
            returnedFromCache = false;

            // Blank or whitespace-only endpoints are rejected before any lookup or request.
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

            if (geocode)
            {
                string geoCodeError = "";
                bool returnedFromCache2 = false;
                // Accepts "lat,lng" with latitude up to 90 and longitude up to 180 in absolute
                // value, with an optional sign and decimals. Whitespace is allowed around the pair
                // and after the comma, but not before it. So "40.7, -74.0" matches, while "40.7
                // ,-74.0" and "95,10" do not.
                string regex = @"^\s*[-+]?([1-8]?\d(\.\d+)?|90(\.0+)?),\s*[-+]?((1[0-7]\d(\.\d+)?|180(\.0+)?)|\d{1,2}(\.\d+)?)\s*$";
                Regex r = new Regex(regex);

                // The loop resolves the origin, then (after
                // the swap) the destination, and the second swap puts both back in place.
                for (int end = 0; end < 2; end++, (origin, destination) = (destination, origin))
                {
                // Get Origin
                if (origin.IsInteger())
                {
                    if (origin.Length == 4)
                        origin = origin.Prepend("0");

                    // Get Lat Lity from local DB if possible
                    var query = feedManager.ExecuteSql(string.Format("SELECT Latitude, Longitude FROM {0} WHERE ZipCode = '{1}'", localDatabase, origin));
                    if (query.Rows.Count == 0)
                    {
                        error = "Invalid Address or Point";
                        return null;
                    }
                    origin = string.Format("{0},{1}", query.Rows[0][0].ToString(), query.Rows[0][1].ToString());
                }
                else if (r.IsMatch(origin))
                {
                    // Remove spaces between latitude and longitude
                    int index = origin.IndexOf(',');
                    // The regex has already guaranteed a comma, so IndexOf finds the separator
                    // here. Trimming both halves turns "40.7, -74.0" into "40.7,-74.0".
                    string latitude = origin.Substring(0, index).Trim();
                    string longitude = origin.Substring(index + 1).Trim();

                    origin = string.Format("{0},{1}", latitude, longitude);
                }
                else
                {
                    // Geocode Address via HERE API
                    var originQuery = GeoCodeHere(out geoCodeError, out returnedFromCache2, origin);
                    // Anything else is geocoded as a bare address through GeoCodeHere, which uses
                    // and fills the shared cache and counts its own request. Its error text is
                    // passed straight through.
                    if (originQuery == null)
                    {
                        error = geoCodeError;
                        return null;
                    }
                    origin = string.Format("{0},{1}", originQuery.Latitude, originQuery.Longitude);
                }
                }
            }

            // Construct API query URL
            StringBuilder sb = new StringBuilder(ServiceBase.ServiceUrl("https://router.hereapi.com/v8/routes", "ZALVARA_HERE_URL"));
            // Values here are appended without escaping; after geocoding, origin and destination
            // are both in "lat,lng" form.
            sb.Append("?transportMode=").Append(transportMode);
            sb.Append("&routingmode=").Append(routingMode);
            sb.Append("&origin=").Append(origin);
            sb.Append("&destination=").Append(destination);

            if (!metric)
                sb.Append("&units=imperial");

            // Only one trailing comma is dropped: "tollroad,ferry," becomes "tollroad,ferry",
            // while "tollroad,," keeps one comma. Otherwise the text is passed on unchanged, using
            // the feature names listed at the top of the method.
            if (!avoidances.IsNullOrEmpty())
            {
                // incoming avoidances string might contain a end comma. Remove it
                if (avoidances.Last().ToString() == ",")
                    avoidances = avoidances.Substring(0, avoidances.Length - 1);

                sb.Append("&avoid[features]=").Append(avoidances);
            }

            // A null or empty departureTime falls back to "any", the same as the parameter
            // default.
            if (departureTime.IsNullOrEmpty())
            {
                sb.Append("&departureTime=any");
            }
            else
            {
                sb.Append("&departureTime=").Append(departureTime);
            }

            // The section loop below reads the travel summaries, polylines and actions requested
            // here, along with departure and arrival places.
            sb.Append("&return=travelSummary,polyline,actions,instructions");
            sb.Append("&apikey=").Append(_hereApiKey);  // API key to use, must be provided

            // Make sure to override cache
            if (!overrideCache)
            {
                // Check if result is in cache
                var cacheResult = GlobalCachingProvider.Instance.GetItem(sb.ToString());
                // The cache key is the whole URL, so any change in mode, units, avoidances,
                // departure time, key or resolved coordinates makes a separate entry.
                if (cacheResult != null)
                {
                    returnedFromCache = true;
                    return (RouteResponse)cacheResult;
                }
            }

            bool hereApiSuccess = false;
            string hereApiErrorMessage = String.Empty;
            var cleanResponse = new RouteResponse();

            string body = SendRequest(sb.ToString(), out hereApiSuccess, out hereApiErrorMessage);
            if (hereApiSuccess)
            {
                // Parse the JSON response
                var route = JsonConvert.DeserializeObject<Route>(body);

                if (route.Routes.Count == 0)
                {
                    error = "Route Not Available"; return null;
                }

                if (route.Routes.Count == 0)
                {
                    error = "Route Not Unavailable"; return null;
                }

                // A route without sections is reported as unavailable rather than returned empty,
                // so the loop below can rely on at least one section for RouteStart and RouteEnd.
                RouteElement myRoute = route.Routes.FirstOrDefault();
                if (myRoute == null || myRoute.Sections == null || myRoute.Sections.Count == 0)
                {
                    error = "Route sections unavailable";
                    return null;
                }

                // Fresh lists are made here, so the AddRange calls below never run on null
                // collections.
                cleanResponse = new RouteResponse()
                {
                    TravelDistance = 0,
                    TravelDuration = 0,
                    Actions = new List<ActionElement>(),
                    PassThrough = new List<PassthroughElement>()
                };

                // 
                // Loop over through the Sections
                // 
                for (int i = 0; i < myRoute.Sections.Count; i++)
                {
                    // Sections are combined in order: lengths and durations are summed, action and
                    // pass-through lists are appended, and polyline strings are concatenated end
                    // to end.
                    var RouteSection = myRoute.Sections[i];

                    // Lengths are summed as returned and converted once after the loop at
                    // 0.000621371192 per meter. For example, sections of 10000 and 6093.44 add to
                    // 16093.44, which becomes about 10.0 miles.
                    cleanResponse.TravelDistance += RouteSection.TravelSummary.Length;
                    cleanResponse.TravelDuration += RouteSection.TravelSummary.Duration;

                    // Add Actions
                    if (RouteSection.Actions != null && RouteSection.Actions.Count > 0)
                    {
                        cleanResponse.Actions.AddRange(RouteSection.Actions);
                    }

                    // Add PassThroughs
                    if (RouteSection.PassThrough != null && RouteSection.PassThrough.Count > 0)
                    {
                        cleanResponse.PassThrough.AddRange(RouteSection.PassThrough);
                    }

                    // First Section
                    if (i == 0)
                    {
                        // RouteStart comes from the first section's departure place and RouteEnd
                        // from the last section's arrival; with one section, both come from the
                        // same section.
                        cleanResponse.RouteStart = string.Format("{0},{1}", RouteSection.Departure.Place.Location.Lat, RouteSection.Departure.Place.Location.Lng);
                    }

                    // Last Section
                    if (i == myRoute.Sections.Count - 1)
                    {
                        cleanResponse.RouteEnd = string.Format("{0},{1}", RouteSection.Arrival.Place.Location.Lat, RouteSection.Arrival.Place.Location.Lng);
                    }

                    // Combine Polylines
                    cleanResponse.Polyline += RouteSection.Polyline;
                }

                // Convert meters to miles
                cleanResponse.TravelDistance = (cleanResponse.TravelDistance * 0.000621371192);

                // Only a completed route is counted and cached. The check after this swaps
                // polyline text longer than 7000 characters for the "{TOO-LARGE}" marker before
                // caching, and RoutingMap tests for that marker to draw numbered points instead of
                // a line.
                _hereDataRequestCount++;

                // NOT SUPPORTED BY JALRAREN ONLINE
                if (cleanResponse.Polyline.Length > 7000)
                    cleanResponse.Polyline = "{TOO-LARGE}";

                // Save to local cache for future reference
                GlobalCachingProvider.Instance.AddItem(sb.ToString(), cleanResponse);
            }
            else
            {
                error = hereApiErrorMessage;
                return null;
            }

            return cleanResponse;
        }
        /// <summary>
        /// Routes through two to twenty-five points in order: the first is the origin, the last is
        /// the destination, and those between become pass-through via points. With geocode set,
        /// each point is resolved as in RouteHere. The response is summarised the same way, with
        /// pass-through details requested as well.
        /// </summary>
        public RouteResponse RouteHereWayPoints(out string error, out bool returnedFromCache, IEnumerable<string> wayPoints, string localDatabase = "JALRARENZipCodePremium",
            string transportMode = "car", string routingMode = "fast", bool geocode = false, bool overrideCache = false, bool metric = false, string avoidances = "", string departureTime = "any")
        {
            // avoidances="controlledAccess", "difficultTurns", "dirtRoads", "ferry", "minimiseDiversion", "motorway", "parking", "seasonalClosure",
            //              "shortDistance", "tollroad", "tunnel", "uTurns"

            // 
            // At least two waypoints are required.
            //  A maximum of 25 waypoints is supported for driving and walking travel modes. 
            //  A maximum of 500 waypoints is supported for all other travel modes.
            // 

            error = "";
            returnedFromCache = false;

            // wayPoints is enumerated several times in this method, so a lazily built sequence is
            // evaluated again for each Count, First, Last and Skip. The 25-point limit below
            // applies whatever transportMode is given.
            if (wayPoints.Count() < 2)
            {
                error = "At least two wayPoints are required.";
                return null;
            }

            if (wayPoints.Count() > 25)
            {
                error = "A maximum of 25 wayPoints is supported for driving and walking travel modes.  Please limit amount of wayPoints and try again.";
                return null;
            }

            if (geocode)
            {
                string geoCodeError = "";
                bool returnedFromCache2 = false;

                if (wayPoints.Count() > 0)
                {
                    IList<string> newwayPoints = new List<string>();

                    string regex = @"^\s*[-+]?([1-8]?\d(\.\d+)?|90(\.0+)?),\s*[-+]?((1[0-7]\d(\.\d+)?|180(\.0+)?)|\d{1,2}(\.\d+)?)\s*$";
                    Regex r = new Regex(regex);

                    // Points are resolved in input order into a new list, so their order is kept.
                    // The first point that fails to resolve ends the call with its error, and no
                    // route request is sent.
                    foreach (var waypoint in wayPoints)
                    {
                        string wp = waypoint;

                        if (wp.IsInteger())
                        {
                            if (wp.Length == 4)
                                wp = wp.Prepend("0");

                            // Get Lat Lity from local DB if possible
                            var query = feedManager.ExecuteSql(string.Format("SELECT Latitude, Longitude FROM {0} WHERE ZipCode = '{1}'", localDatabase, wp));
                            if (query.Rows.Count == 0)
                            {
                                error = "Invalid Address or Point";
                                return null;
                            }
                            newwayPoints.Add(string.Format("{0},{1}", query.Rows[0][0].ToString(), query.Rows[0][1].ToString()));
                        }
                        else if (r.IsMatch(wp))
                        {
                            int index = wp.IndexOf(',');
                            string latitude = wp.Substring(0, index).Trim();
                            string longitude = wp.Substring(index + 1).Trim();

                            newwayPoints.Add(string.Format("{0},{1}", latitude, longitude));
                        }
                        else
                        {
                            var wpResult = GeoCodeHere(out geoCodeError, out returnedFromCache2, wp);
                            if (wpResult == null)
                            {
                                error = geoCodeError;
                                return null;
                            }
                            newwayPoints.Add(string.Format("{0},{1}", wpResult.Latitude, wpResult.Longitude));
                        }
                    }

                    // From here on, wayPoints holds the resolved "lat,lng" strings when geocode
                    // was set.
                    wayPoints = newwayPoints;
                }
            }

            // Construct API query URL
            StringBuilder sb = new StringBuilder(ServiceBase.ServiceUrl("https://router.hereapi.com/v8/routes", "ZALVARA_HERE_URL"));
            sb.Append("?transportMode=").Append(transportMode);
            sb.Append("&routingmode=").Append(routingMode);
            // First and Last pick the endpoints. For points A, B, C, D the URL gets origin A and
            // destination D, and B and C are added below as via values.
            sb.Append("&origin=").Append(wayPoints.First().ToString());         // origin
            sb.Append("&destination=").Append(wayPoints.Last().ToString());     // destination

            if (!metric)
                sb.Append("&units=imperial");

            if (!avoidances.IsNullOrEmpty())
            {
                // incoming avoidances string might contain a end comma. Remove it
                if (avoidances.Last().ToString() == ",")
                    avoidances = avoidances.Substring(0, avoidances.Length - 1);

                sb.Append("&avoid[features]=").Append(avoidances);
            }

            if (departureTime.IsNullOrEmpty())
            {
                sb.Append("&departureTime=any");
            }
            else
            {
                sb.Append("&departureTime=").Append(departureTime);
            }
            sb.Append("&return=travelSummary,polyline,actions,instructions,passthrough");
            sb.Append("&apikey=").Append(_hereApiKey);  // API key to use, must be provided

            // Add the intermediate WayPoints as via; origin and destination are already set
            wayPoints.Skip(1).Take(wayPoints.Count() - 2).ForEach((item) =>
            {
                // Skip(1).Take(Count - 2) yields the points between origin and destination. Each
                // is URL-encoded, so "40.7,-74.0" is sent as 40.7%2c-74.0, and marked passThrough.
                // These via parameters follow the apikey and are part of the cache key.
                sb.Append(string.Format("&via={0}!passThrough=true", System.Web.HttpUtility.UrlEncode(item.ToString())));
            });

            // Make sure to override cache
            if (!overrideCache)
            {
                // Check if result is in cache
                var cacheResult = GlobalCachingProvider.Instance.GetItem(sb.ToString());
                // As in RouteHere, the cache is checked only once the full URL, via points
                // included, has been built.
                if (cacheResult != null)
                {
                    returnedFromCache = true;
                    return (RouteResponse)cacheResult;
                }
            }

            // Submit query to API
            bool hereApiSuccess = false;
            string hereApiErrorMessage = String.Empty;
            RouteResponse cleanResponse = new RouteResponse();

            string body = SendRequest(sb.ToString(), out hereApiSuccess, out hereApiErrorMessage);
            if (hereApiSuccess)
            {
                // Parse the JSON response
                var route = JsonConvert.DeserializeObject<Route>(body);

                if (route.Routes.Count == 0)
                {
                    error = "Route Not Available"; return null;
                }

                if (route.Routes.Count == 0)
                {
                    error = "Route Not Unavailable"; return null;
                }

                RouteElement myRoute = route.Routes.FirstOrDefault();
                if (myRoute == null || myRoute.Sections == null || myRoute.Sections.Count == 0)
                {
                    error = "Route sections unavailable";
                    return null;
                }

                cleanResponse = new RouteResponse()
                {
                    TravelDistance = 0,
                    TravelDuration = 0,
                    Actions = new List<ActionElement>(),
                    PassThrough = new List<PassthroughElement>()
                };

                // 
                // Loop over through the Sections
                // 
                for (int i = 0; i < myRoute.Sections.Count; i++)
                {
                    var RouteSection = myRoute.Sections[i];

                    // Section handling below matches RouteHere: summed summaries, appended actions
                    // and pass-throughs, concatenated polylines.
                    cleanResponse.TravelDistance += RouteSection.TravelSummary.Length;
                    cleanResponse.TravelDuration += RouteSection.TravelSummary.Duration;

                    // Add Actions
                    if (RouteSection.Actions != null && RouteSection.Actions.Count > 0)
                    {
                        cleanResponse.Actions.AddRange(RouteSection.Actions);
                    }

                    // Add PassThroughs
                    if (RouteSection.PassThrough != null && RouteSection.PassThrough.Count > 0)
                    {
                        cleanResponse.PassThrough.AddRange(RouteSection.PassThrough);
                    }

                    // First Section
                    if (i == 0)
                    {
                        cleanResponse.RouteStart = string.Format("{0},{1}", RouteSection.Departure.Place.Location.Lat, RouteSection.Departure.Place.Location.Lng);
                    }

                    // Last Section
                    if (i == myRoute.Sections.Count - 1)
                    {
                        cleanResponse.RouteEnd = string.Format("{0},{1}", RouteSection.Arrival.Place.Location.Lat, RouteSection.Arrival.Place.Location.Lng);
                    }

                    // Combine Polylines
                    cleanResponse.Polyline += RouteSection.Polyline;
                }

                // Convert meters to miles
                cleanResponse.TravelDistance = (cleanResponse.TravelDistance * 0.000621371192);

                // Counting and caching happen only after a full summary. As in RouteHere, the
                // 7000-character limit turns the polyline into the "{TOO-LARGE}" marker that
                // RoutingMap checks for.
                _hereDataRequestCount++;

                // NOT SUPPORTED BY JALRAREN ONLINE
                if (cleanResponse.Polyline.Length > 7000)
                {
                    cleanResponse.Polyline = "{TOO-LARGE}";
                }

                // Save to local cache for future reference
                GlobalCachingProvider.Instance.AddItem(sb.ToString(), cleanResponse);
            }
            else
            {
                error = hereApiErrorMessage;
                return null;
            }

            return cleanResponse;
        }
        #endregion

        #region LocationMap
        /// <summary>
        /// Returns a map image centred on one location at zoom 15 with a point marker, or null with
        /// error set. With geocode set, numeric input is looked up in the zip table and other input
        /// is geocoded through GeoCodeHere. Without it, the query is used unchanged as the centre
        /// text.
        /// </summary>
        public Bitmap LocationMap(out string error, out bool returnedFromCache, string query = "", string mapType = "0", string mapSize = "500,500",
            string localDatabase = "JALRARENZipCodePremium", string transportMode = "car", string routingMode = "fast", bool geocode = false, bool overrideCache = false, bool metric = false)
        {
            // API V2 https://developer.here.com/rest-apis/documentation/map-image/topics/request-constructing.html
            // API V3 https://developer.here.com/documentation/map-image/api_reference.html

            error = "";
            returnedFromCache = false;

            if (geocode)
            {
                // Get location
                if (query.IsInteger())
                {
                    if (query.Length == 4)
                        query = query.Prepend("0");

                    // Get Lat Lity from local DB if possible
                    var queryResult = feedManager.ExecuteSql(string.Format("SELECT Latitude, Longitude FROM {0} WHERE ZipCode = '{1}'", localDatabase, query));
                    if (queryResult.Rows.Count == 0)
                    {
                        error = "Invalid Address or Point";
                        return null;
                    }
                    query = string.Format("{0},{1}", queryResult.Rows[0][0].ToString(), queryResult.Rows[0][1].ToString());
                }
                else
                {
                    string geoCodeError = string.Empty;
                    bool returnedFromCache2 = false;

                    var originQuery = GeoCodeHere(out geoCodeError, out returnedFromCache2, query);
                    if (originQuery == null)
                    {
                        error = geoCodeError;
                        return null;
                    }
                    query = string.Format("{0},{1}", originQuery.Latitude, originQuery.Longitude);
                }
            }

            // Create Map Size
            // mapSize width,height
            string mapLocation = query;
            string mapZoomLvl = "15";
            // mapSize is "width,height". Text without a comma makes the [1] index throw, and that
            // exception is not caught in this method.
            string mapHeight = mapSize.Split(',')[1].ToString();
            string mapWidth = mapSize.Split(',')[0].ToString();
            string mapStyle = "lite.day"; // max.day | max.night | mid.day | mid.night | mobile.day | lite.day | lite.night

            StringBuilder sb = new StringBuilder(ServiceBase.ServiceUrl("https://maps.hereapi.com/mia/v3/base/mc/center:", "ZALVARA_HERE_URL"));
            sb.Append(mapLocation);
            sb.Append(";zoom=").Append(mapZoomLvl);
            // The size segment is written as height, then "x", then width, followed by the png8
            // format.
            sb.Append("/").Append(mapHeight).Append("x").Append(mapWidth);
            sb.Append("/png8");
            sb.Append("?apikey=").Append(_hereApiKey);
            sb.Append("&style=").Append(mapStyle);
            // The same location is drawn as a medium point marker. In this overlay it is
            // URL-encoded, while in the centre segment above it is appended raw.
            sb.Append("&overlay=point:").Append(System.Web.HttpUtility.UrlEncode(mapLocation)).Append(";size=medium");

            // Make sure to override cache
            if (!overrideCache)
            {
                // Check if result is in cache
                var cacheResult = GlobalCachingProvider.Instance.GetItem(sb.ToString());
                // Images are cached as Bitmap objects under the full URL and handed back directly
                // on a hit.
                if (cacheResult != null)
                {
                    returnedFromCache = true;
                    return (Bitmap)cacheResult;
                }
            }

            bool hereApiSuccess = false;
            string hereApiErrorMessage = String.Empty;
            // SendMapRequest returns a Bitmap detached from the response stream, so it can be
            // cached and handed out after the request has finished.
            Bitmap response = SendMapRequest(sb.ToString(), out hereApiSuccess, out hereApiErrorMessage);
            if (hereApiSuccess)
            {
                _hereDataRequestCount++;

                // Save to local cache for future reference
                GlobalCachingProvider.Instance.AddItem(sb.ToString(), response);
            }
            else
            {
                error = hereApiErrorMessage;
                return null;
            }

            return response;
        }
        #endregion

        #region RoutingMap
        /// <summary>
        /// Draws a route map for two or more points and fits the view to the bounding box of the
        /// points. It overlays either the given encoded polyline or, when the polyline is the
        /// "{TOO-LARGE}" marker, one labelled marker per point. Points are resolved as in
        /// RouteHereWayPoints when geocode is set; otherwise they are expected as "lat,lng" text.
        /// </summary>
        public Bitmap RoutingMap(out string error, out bool returnedFromCache, IEnumerable<string> wayPoints, string polyline = "", string mapType = "0",
            string mapSize = "500,500", string localDatabase = "JALRARENZipCodePremium", string transportMode = "car", string routingMode = "fast", bool geocode = false, bool overrideCache = false, bool metric = false)
        {
            // API V2 https://developer.here.com/rest-apis/documentation/map-image/topics/request-constructing.html
            // API V3 https://developer.here.com/documentation/map-image/api_reference.html

            error = "";
            returnedFromCache = false;

            if (wayPoints.Count() < 2)
            {
                error = "At least two wayPoints are required.";
                return null;
            }

            if (geocode)
            {
                string geoCodeError = "";
                bool returnedFromCache2 = false;

                if (wayPoints.Count() > 0)
                {
                    IList<string> newwayPoints = new List<string>();

                    string regex = @"^\s*[-+]?([1-8]?\d(\.\d+)?|90(\.0+)?),\s*[-+]?((1[0-7]\d(\.\d+)?|180(\.0+)?)|\d{1,2}(\.\d+)?)\s*$";
                    Regex r = new Regex(regex);

                    foreach (var waypoint in wayPoints)
                    {
                        string wp = waypoint;

                        if (wp.IsInteger())
                        {
                            if (wp.Length == 4)
                                wp = wp.Prepend("0");

                            // Get Lat Lity from local DB if possible
                            var query = feedManager.ExecuteSql(string.Format("SELECT Latitude, Longitude FROM {0} WHERE ZipCode = '{1}'", localDatabase, wp));
                            if (query.Rows.Count == 0)
                            {
                                error = "Invalid Address or Point";
                                return null;
                            }
                            newwayPoints.Add(string.Format("{0},{1}", query.Rows[0][0].ToString(), query.Rows[0][1].ToString()));
                        }
                        else if (r.IsMatch(wp))
                        {
                            int index = wp.IndexOf(',');
                            string latitude = wp.Substring(0, index).Trim();
                            string longitude = wp.Substring(index + 1).Trim();

                            newwayPoints.Add(string.Format("{0},{1}", latitude, longitude));
                        }
                        else
                        {
                            var wpResult = GeoCodeHere(out geoCodeError, out returnedFromCache2, wp);
                            if (wpResult == null)
                            {
                                error = geoCodeError;
                                return null;
                            }
                            newwayPoints.Add(string.Format("{0},{1}", wpResult.Latitude, wpResult.Longitude));
                        }
                    }

                    wayPoints = newwayPoints;
                }
            }

            // Compute the min/max
            double minLatitude = double.MaxValue;
            double minLongitude = double.MaxValue;
            double maxLatitude = double.MinValue;
            double maxLongitude = double.MinValue;

            foreach (var waypoint in wayPoints)
            {
                string[] location = waypoint.Split(',');
                // Each point is split at its commas and the first two parts are parsed with the
                // invariant culture. "40.7,-74.0" works, but a comma decimal separator or a
                // missing longitude throws, and this method does not catch it.
                double latitude = double.Parse(location[0], CultureInfo.InvariantCulture);
                double longitude = double.Parse(location[1], CultureInfo.InvariantCulture);

                if (latitude < minLatitude) minLatitude = latitude;
                if (longitude < minLongitude) minLongitude = longitude;
                if (latitude > maxLatitude) maxLatitude = latitude;
                if (longitude > maxLongitude) maxLongitude = longitude;
            }

            // Calculate the mid point
            double centerLatitude = (minLatitude + maxLatitude) / 2;
            // The centre is the midpoint of the bounding box, formatted invariantly: points
            // (40,-75) and (42,-73) give "41,-74".
            double centerLongitude = (minLongitude + maxLongitude) / 2;
            string center = string.Format(CultureInfo.InvariantCulture, "{0},{1}", centerLatitude, centerLongitude);

            // Calculate the Zoom level
            string mapWidth = mapSize.Split(',')[0];
            string mapHeight = mapSize.Split(',')[1];

            int mapHeightInt = int.Parse(mapHeight);
            int mapWidthInt = int.Parse(mapWidth);

            // Each zoom below is log2 of pixels times 360 over span times 256. zoomx pairs the map
            // height with the longitude span, zoomy pairs the width with the latitude span, and
            // the smaller one wins. For "500,500" with spans of 1 degree longitude and 0.5
            // latitude, zoomx is log2(703.1) ≈ 9.46 and zoomy is log2(1406.3) ≈ 10.46, so 9.46 is
            // kept.
            double distLatitude = maxLatitude - minLatitude;
            double distLongitude = maxLongitude - minLongitude;

            // A zero span, as when all points are identical, would make the division infinite, so
            // it is replaced by 0.00001 degrees. For a 500-pixel map this gives about 26, which
            // the clamp below reduces to 20.
            if (distLatitude == 0) distLatitude = 0.000010;
            if (distLongitude == 0) distLongitude = 0.000010;

            // Magic
            double zoomx = Math.Log((double)(mapHeightInt * 360) / (distLongitude * 256), 2);
            double zoomy = Math.Log((double)(mapWidthInt * 360) / (distLatitude * 256), 2);
            double zoomLevel = Math.Min(zoomx, zoomy);

            // Flooring and then clamping keep the level within 0 to 20: 9.46 becomes 9, and a
            // negative value from a very wide span on a small map becomes 0.
            int gmapZoom = (int)Math.Floor(zoomLevel);
            if (gmapZoom > 20)
                gmapZoom = 20;

            if (gmapZoom < 0)
                gmapZoom = 0;

            string mapZoomLvl = gmapZoom.ToString();
            // The colour is hex without the hash; it is appended after "%23", the encoded '#'.
            string polylineColor = "1652B4";
            string polylineWidth = "6";

            // mapSize width,height

            StringBuilder sb = new StringBuilder(ServiceBase.ServiceUrl("https://maps.hereapi.com/mia/v3/base/mc/center:", "ZALVARA_HERE_URL"));
            sb.Append(center);
            sb.Append(";zoom=").Append(mapZoomLvl);
            sb.Append("/").Append(mapHeight).Append("x").Append(mapWidth).Append("/png8");
            // Next, the overlay is chosen. The polyline is compared after ToUpper, so
            // "{too-large}" in any letter case selects numbered markers, and a null polyline
            // throws at that comparison.
            sb.Append("?apikey=").Append(_hereApiKey);

            // Too large polylines are replaced by waypoint markers
            if (polyline.ToUpper() != "{TOO-LARGE}")
            {
                sb.Append("&overlay=line:").Append(polyline);
                sb.Append(";color=%23").Append(polylineColor);
            }
            else
            {
                // Markers are labelled from 0 in the order of wayPoints after geocoding, so the
                // origin gets 0 and the destination gets the highest label.
                int counter = 0;
                foreach (var waypoint in wayPoints)
                {
                    sb.Append("&overlay=point:").Append(System.Web.HttpUtility.UrlEncode(waypoint)).Append(";size=small;label=").Append(counter);
                    counter++;
                }
            }

            // The cache is checked after the overlays are added, so the same view with a different
            // polyline or marker set is cached separately.
            if (!overrideCache)
            {
                // Check if result is in cache
                var cacheResult = GlobalCachingProvider.Instance.GetItem(sb.ToString());
                if (cacheResult != null)
                {
                    returnedFromCache = true;
                    return (Bitmap)cacheResult;
                }
            }

            bool hereApiSuccess = false;
            string hereApiErrorMessage = String.Empty;
            Bitmap response = SendMapRequest(sb.ToString(), out hereApiSuccess, out hereApiErrorMessage);
            if (hereApiSuccess)
            {
                _hereDataRequestCount++;

                // Save to local cache for future reference
                GlobalCachingProvider.Instance.AddItem(sb.ToString(), response);
            }
            else
            {
                error = hereApiErrorMessage;
                return null;
            }

            return response;
        }
        #endregion

        #region SendRequest
        /// <summary>
        /// Performs a GET and returns the body text, reporting success and the error text through
        /// out parameters instead of throwing. A 429 answer is retried after a one-second pause, up
        /// to three attempts in total. The third 429 is rethrown to the outer catch and reported as
        /// a failure; any other exception ends at once with an empty body.
        /// </summary>
        private string SendRequest(string url, out bool success, out string errorMessage)
        {
            string body;
            try
            {
                try
                {
                    // Update SSL protocols supported
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls |
                                                           SecurityProtocolType.Tls11 |
                                                           SecurityProtocolType.Tls12;
                }
                catch (Exception)
                {
                    // Swallow exception
                }

                // We get hit with too many requests from the API.
                // We will want to back off it a few times
                int tryCounter = 3;
                // tryCounter starts at 3: the first and second 429 count it down to 2 and 1 and
                // sleep, and the third brings it to 0 and rethrows.
                while (true)
                {
                    try
                    {
                        // Make API request
                        HttpWebRequest request = (HttpWebRequest)HttpWebRequest.Create(url);
                        request.ContentType = "application/json";
                        request.Method = "GET";

                        // GetResponse throws a WebException for error status codes, so 4xx and 5xx
                        // answers land in the catch block and never reach the reader.
                        HttpWebResponse response = (HttpWebResponse)request.GetResponse();

                        using (var sr = new StreamReader(response.GetResponseStream()))
                        {
                            success = true;
                            errorMessage = string.Empty;

                            // Return the interpreted JSON
                            body = sr.ReadToEnd();

                            // Exit Loop
                            break;
                        }
                    }
                    catch (Exception ex)
                    {
                        // Rate limiting is recognised by this exact exception message only. A
                        // differently worded message is handled like any other error, without
                        // retry.
                        if (ex.Message == "The remote server returned an error: (429) Too Many Requests.")
                        {
                            if (--tryCounter == 0)
                                throw;

                            // Thread sleep will block the main UI while retrying, but this prevents premature failure
                            Thread.Sleep(1000);
                        }
                        else
                        {
                            // Other failures, such as 401, 404 or a network error, return at once
                            // with the exception's message, which callers pass on as their error
                            // text.
                            success = false;
                            errorMessage = ex.Message;
                            body = "";

                            // Exit Loop
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Reached by the rethrown third 429 and by anything thrown outside the inner try;
                // the message becomes the caller's error text.
                success = false;
                errorMessage = ex.Message;
                body = "";
            }

            return body;
        }
        /// <summary>
        /// Uses the same retry and error handling as SendRequest, but decodes the response stream
        /// into a Bitmap and returns null on failure.
        /// </summary>
        private Bitmap SendMapRequest(string url, out bool success, out string errorMessage)
        {
            Bitmap body;
            try
            {
                try
                {
                    // Update SSL protocols supported
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls |
                                                           SecurityProtocolType.Tls11 |
                                                           SecurityProtocolType.Tls12;
                }
                catch (Exception)
                {
                    // Swallow exception
                }

                // We get hit with too many requests from the API.
                // We will want to back off it a few times
                int tryCounter = 3;
                while (true)
                {
                    try
                    {
                        // Make API request
                        HttpWebRequest request = (HttpWebRequest)HttpWebRequest.Create(url);
                        request.ContentType = "application/json";
                        request.Method = "GET";

                        HttpWebResponse response = (HttpWebResponse)request.GetResponse();

                        using (var sr = new StreamReader(response.GetResponseStream()))
                        {
                            success = true;
                            errorMessage = string.Empty;

                            // Return a copy of the map image, which does not need the stream
                            // closed at the end of this block
                            using (Bitmap image = new Bitmap(sr.BaseStream))
                                body = new Bitmap(image);

                            // Exit Loop
                            break;
                        }
                    }
                    catch (Exception ex)
                    {
                        if (ex.Message == "The remote server returned an error: (429) Too Many Requests.")
                        {
                            if (--tryCounter == 0)
                            {
                                // API Failed
                                throw;
                            }

                            // Thread sleep will block the main UI while retrying, but this prevents premature failure
                            Thread.Sleep(1000);
                        }
                        else
                        {
                            // A response that is not a readable image also fails here, since the
                            // Bitmap constructor throws on it, and is reported with that
                            // exception's message.
                            success = false;
                            errorMessage = ex.Message;
                            body = null;

                            // Exit Loop
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                success = false;
                errorMessage = ex.Message;
                body = null;
            }

            return body;
        }
        #endregion

        #region DecodePolyline
        /// <summary>
        /// Decodes the five-decimal encoded polyline format: each coordinate is stored as its
        /// change from the previous one, written as 5-bit groups in characters offset by 63,
        /// latitude before longitude. For example, "a@" decodes to 17 and "@" to -1. A null string
        /// throws before the try block; a truncated string ends with the points completed so far.
        /// </summary>
        public static List<Coordinate> DecodePolyline(string encoded)
        {
            var points = new List<Coordinate>();
            int index = 0, len = encoded.Length;
            int lat = 0, lng = 0;

            try
            {
                while (index < len)
                {
                    int b, shift = 0, result = 0;
                    do
                    {
                        // Subtracting 63 recovers a 6-bit value. Its low five bits are data placed
                        // at increasing shifts, and the 0x20 bit means another character follows.
                        // For example, 'a' gives 34 (data 2, continue), then '@' gives 1 at shift
                        // 5, for a total of 34.
                        b = encoded[index++] - 63;
                        result |= (b & 0x1f) << shift;
                        shift += 5;
                    } while (b >= 0x20);
                    // The lowest bit holds the sign: 34 is even, so the delta is 34 >> 1 = 17,
                    // while 1 is odd and gives ~(0) = -1.
                    int dlat = ((result & 1) != 0 ? ~(result >> 1) : (result >> 1));
                    lat += dlat;

                    shift = 0;
                    result = 0;
                    do
                    {
                        b = encoded[index++] - 63;
                        result |= (b & 0x1f) << shift;
                        shift += 5;
                    } while (b >= 0x20);
                    int dlng = ((result & 1) != 0 ? ~(result >> 1) : (result >> 1));
                    lng += dlng;

                    // Running totals are in hundred-thousandths of a degree, so a sum of 3850000
                    // becomes 38.5.
                    points.Add(new Coordinate(lat / 100000.0, lng / 100000.0));
                }
            }
            catch (Exception)
            {
                // Swallow
            }

            // On malformed input, the swallowed exception leaves a list that stops at the last
            // complete latitude/longitude pair.
            return points;
        }
        #endregion

        #region SimplifyPolyline
        /// <summary>
        /// Reduces a line to fewer points with Douglas-Peucker: the endpoints are kept, and
        /// DouglasPeuckerReduction adds any point farther than tolerance from its surrounding
        /// chord. Distances are planar in raw degrees, so tolerance is in degrees too. Null or
        /// fewer than three points are returned unchanged as the same list.
        /// </summary>
        public static List<Coordinate> SimplifyPolyline(List<Coordinate> points, double tolerance)
        {
            if (points == null || points.Count < 3)
                return points;

            // Both ends are seeded before the recursion, which only adds interior indexes, so no
            // index is added twice.
            List<int> pointIndexesToKeep = new List<int>() { 0, points.Count - 1 };

            DouglasPeuckerReduction(points, 0, points.Count - 1, tolerance, pointIndexesToKeep);

            // Sort the indexes to keep
            pointIndexesToKeep.Sort();

            // The recursion adds indexes depth-first, so the sort above restores the original
            // order. For example, (0,0), (1,0.5), (2,0) with tolerance 0.1 keeps all three, since
            // the middle point lies 0.5 from the chord.
            var newPoints = new List<Coordinate>();
            foreach (var index in pointIndexesToKeep)
            {
                newPoints.Add(points[index]);
            }

            return newPoints;
        }
        /// <summary>
        /// Encodes points in the format DecodePolyline reads: each coordinate is rounded to five
        /// decimals, turned into a change from the previous point (starting at 0,0), and written
        /// latitude first through EncodeNumber.
        /// </summary>
        public static string EncodePolyline(List<Coordinate> points)
        {
            StringBuilder sb = new StringBuilder();
            int prevLat = 0, prevLng = 0;

            foreach (var loc in points)
            {
                // Scaling by 100000 turns 38.5 into 3850000. Math.Round rounds an exact halfway
                // value to the even integer by default.
                int lat = (int)Math.Round(loc.Latitude * 100000);
                int lng = (int)Math.Round(loc.Longitude * 100000);

                // Only the first point is encoded in full; later ones are encoded by their
                // difference, which keeps the text short when points are close.
                int dLat = lat - prevLat;
                int dLng = lng - prevLng;

                sb.Append(EncodeNumber(dLat));
                sb.Append(EncodeNumber(dLng));

                prevLat = lat;
                prevLng = lng;
            }

            return sb.ToString();
        }
        #endregion

        #region DouglasPeuckerReduction
        /// <summary>
        /// Finds the interior point between first and last that lies farthest from the chord
        /// joining them. If that distance exceeds tolerance, the point is kept and both halves are
        /// processed the same way; otherwise every point between them is dropped.
        /// </summary>
        private static void DouglasPeuckerReduction(List<Coordinate> points, int first, int last, double tolerance, List<int> pointIndexesToKeep)
        {
            double maxDistance = 0;
            int maxIndex = 0;

            // Only strictly interior indexes are checked. When last is first + 1, the loop does
            // nothing and maxDistance stays 0, which ends the recursion.
            for (int i = first + 1; i < last; i++)
            {
                double distance = PerpendicularDistance(points[first], points[last], points[i]);
                if (distance > maxDistance)
                {
                    maxDistance = distance;
                    maxIndex = i;
                }
            }

            // The comparison is strict, so a point lying exactly at tolerance is dropped.
            if (maxDistance > tolerance)
            {
                pointIndexesToKeep.Add(maxIndex);
                DouglasPeuckerReduction(points, first, maxIndex, tolerance, pointIndexesToKeep);
                DouglasPeuckerReduction(points, maxIndex, last, tolerance, pointIndexesToKeep);
            }
        }
        #endregion

        #region PerpendicularDistance
        /// <summary>
        /// Returns the distance from point to the line through point1 and point2, treating latitude
        /// and longitude as plain x and y.
        /// </summary>
        private static double PerpendicularDistance(Coordinate point1, Coordinate point2, Coordinate point)
        {
            // This is the shoelace formula for the triangle's area: for (0,0), (2,0) and (1,0.5)
            // it gives 0.5.
            double area = Math.Abs(0.5 * (point1.Latitude * point2.Longitude + point2.Latitude * point.Longitude + point.Latitude * point1.Longitude - point2.Latitude * point1.Longitude - point.Latitude * point2.Longitude - point1.Latitude * point.Longitude));
            double bottom = Math.Sqrt(Math.Pow(point1.Latitude - point2.Latitude, 2) + Math.Pow(point1.Longitude - point2.Longitude, 2));
            // Height is twice the area over the base: 0.5 / 2 * 2 = 0.5. Coincident end points
            // give a base of 0, and the distance is returned as 0 instead of dividing.
            double height = bottom == 0 ? 0 : area / bottom * 2;
            return height;
        }
        #endregion

        #region EncodeNumber
        /// <summary>
        /// Writes one signed value as polyline characters, reversing one inner loop of
        /// DecodePolyline: 17 becomes "a@" and -1 becomes "@".
        /// </summary>
        private static string EncodeNumber(int num)
        {
            // Shifting left frees the low bit for the sign, and inverting negatives sets it: -1
            // becomes -2, then ~(-2) = 1, while 17 becomes 34.
            num <<= 1;
            if (num < 0)
                num = ~num;

            StringBuilder sb = new StringBuilder();
            // While more than five bits remain, the low five are written with the 0x20
            // continuation flag. For 34, this writes (0x20 | 2) + 63, which is 'a', and leaves 1,
            // written last as '@'.
            while (num >= 0x20)
            {
                sb.Append((char)((0x20 | (num & 0x1f)) + 63));
                num >>= 5;
            }

            sb.Append((char)(num + 63));

            return sb.ToString();
        }
        #endregion

        #region Coordinate
        /// <summary>
        /// A plain latitude/longitude pair in degrees used by the polyline helpers; it holds no
        /// other state.
        /// </summary>
        public class Coordinate
        {
            public double Latitude { get; set; }
            public double Longitude { get; set; }

            public Coordinate(double lat, double lng)
            {
                Latitude = lat;
                Longitude = lng;
            }
        }
        #endregion
    }
}

/*
 * Json.NET writes this request body from these properties. Every member except Origin and
 * Destination is left out when null, but those two are written as null if unset. RouteModifiers is
 * a reference, so leaving it null drops avoidTolls and avoidHighways from the request.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform
{
    /// <summary>
    /// Body of a Routes API directions/v2:computeRoutes request. Members left null are not sent.
    /// </summary>
    public class GeoRouteRequestBody
    {
        [JsonProperty("origin")]
        public RouteWayPoint Origin { get; set; }

        [JsonProperty("destination")]
        public RouteWayPoint Destination { get; set; }

        /// <summary>
        /// Only null is dropped; an empty list is still written as [].
        /// </summary>
        [JsonProperty("intermediates", NullValueHandling = NullValueHandling.Ignore)]
        public List<RouteWayPoint> Intermediates { get; set; }

        /// <summary>
        /// Plain text, not an enum, so the value goes out exactly as set.
        /// </summary>
        [JsonProperty("travelMode", NullValueHandling = NullValueHandling.Ignore)]
        public string TravelMode { get; set; }

        [JsonProperty("routingPreference", NullValueHandling = NullValueHandling.Ignore)]
        public string RoutingPreference { get; set; }

        /// <summary>
        /// RFC 3339 time, e.g. "2024-10-30T15:00:00Z".
        /// </summary>
        [JsonProperty("departureTime", NullValueHandling = NullValueHandling.Ignore)]
        public string DepartureTime { get; set; }

        [JsonProperty("trafficModel", NullValueHandling = NullValueHandling.Ignore)]
        public string TrafficModel { get; set; }

        /// <summary>
        /// Null sends no routeModifiers object; a set object always sends both of its flags.
        /// </summary>
        [JsonProperty("routeModifiers", NullValueHandling = NullValueHandling.Ignore)]
        public RouteModifiers RouteModifiers { get; set; }

        [JsonProperty("units", NullValueHandling = NullValueHandling.Ignore)]
        public string Units { get; set; }
    }
}

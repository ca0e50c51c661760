/*
 * Json.NET binds a Bing Maps REST reply into these classes by the JsonProperty names. A Response
 * holds resource sets, each set holds resources, and each resource fills only the members of its
 * own kind. Members marked JsonIgnore are never read or written by the serializer. Number members
 * (int, long, double) stay 0 when their key is absent, so a real 0 cannot be told apart from a
 * missing value, while reference members stay null.
 */
using System.Collections.Generic;
using System.Drawing;
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.BingMaps
{
    /// <summary>
    /// Root of a Bing Maps REST reply. The client also uses it for map images (MapImage) and for
    /// its own input checks (ErrorMessage); neither comes from the JSON.
    /// </summary>
    public class Response
    {
        /// <summary>
        /// Kept as text rather than an enum, so any value Bing sends binds without error.
        /// </summary>
        [JsonProperty("authenticationResultCode")]
        public string AuthenticationResultCode { get; set; }

        /// <summary>
        /// An int, so it reads 0 when the key is absent rather than failing.
        /// </summary>
        [JsonProperty("statusCode")]
        public int StatusCode { get; set; }

        [JsonProperty("statusDescription")]
        public string StatusDescription { get; set; }

        /// <summary>
        /// Null when the reply has no errorDetails key, not an empty list.
        /// </summary>
        [JsonProperty("errorDetails")]
        public List<string> ErrorDetails { get; set; }

        [JsonProperty("traceId")]
        public string TraceId { get; set; }

        /// <summary>
        /// Null when absent; reading ResourceSets[0].Resources[0] needs a null and count check at
        /// both levels.
        /// </summary>
        [JsonProperty("resourceSets")]
        public List<ResourceSet> ResourceSets { get; set; }

        /// <summary>
        /// A System.Drawing Bitmap holds unmanaged resources until it is disposed; JsonIgnore keeps
        /// the serializer from trying to bind it.
        /// </summary>
        [JsonIgnore]
        public Bitmap MapImage { get; set; }

        /// <summary>
        /// Filled by code, never by the reply; null means no message was set.
        /// </summary>
        [JsonIgnore]
        public string ErrorMessage { get; set; }
    }

    public class ResourceSet
    {
        /// <summary>
        /// The count Bing reports; nothing here checks it against Resources.Count, so index by the
        /// list, not by this number.
        /// </summary>
        [JsonProperty("estimatedTotal")]
        public long EstimatedTotal { get; set; }

        [JsonProperty("resources")]
        public List<Resource> Resources { get; set; }
    }

    /// <summary>
    /// One resource of a resource set. Bing sends a Location, a Route, an Isochrone or a
    /// SnapToRoad resource (named in Type); each fills its own members and leaves the rest null.
    /// </summary>
    public class Resource
    {
        /// <summary>
        /// The JSON key "__type" binds as a plain string, so it does not drive Json.NET type
        /// handling, and every kind of resource binds to this one class.
        /// </summary>
        [JsonProperty("__type")]
        public string Type { get; set; }

        /// <summary>
        /// A list, so its length is not checked when binding.
        /// </summary>
        [JsonProperty("bbox")]
        public List<double> BoundingBox { get; set; }

        // Location
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Null for any resource that is not a Location.
        /// </summary>
        [JsonProperty("point")]
        public Point Point { get; set; }

        [JsonProperty("address")]
        public Address Address { get; set; }

        /// <summary>
        /// High, Medium or Low.
        /// </summary>
        [JsonProperty("confidence")]
        public string Confidence { get; set; }

        [JsonProperty("entityType")]
        public string EntityType { get; set; }

        /// <summary>
        /// Null when absent; each entry is a separate code string.
        /// </summary>
        [JsonProperty("matchCodes")]
        public List<string> MatchCodes { get; set; }

        // Route
        [JsonProperty("distanceUnit")]
        public string DistanceUnit { get; set; }

        /// <summary>
        /// Unit of the durations below, kept as sent; nothing here converts it.
        /// </summary>
        [JsonProperty("durationUnit")]
        public string DurationUnit { get; set; }

        /// <summary>
        /// In DistanceUnit; 0 when absent, like every double member here.
        /// </summary>
        [JsonProperty("travelDistance")]
        public double TravelDistance { get; set; }

        [JsonProperty("travelDuration")]
        public double TravelDuration { get; set; }

        /// <summary>
        /// In DurationUnit; 0 when Bing omits it, which is not the same as no delay.
        /// </summary>
        [JsonProperty("travelDurationTraffic")]
        public double TravelDurationTraffic { get; set; }

        [JsonProperty("travelMode")]
        public string TravelMode { get; set; }

        /// <summary>
        /// Null unless this is a Route resource.
        /// </summary>
        [JsonProperty("routeLegs")]
        public List<RouteLeg> RouteLegs { get; set; }

        // Isochrone
        [JsonProperty("polygons")]
        public List<Polygon> Polygons { get; set; }

        // SnapToRoad
        [JsonProperty("snappedPoints")]
        public List<SnappedPoint> SnappedPoints { get; set; }
    }

    /// <summary>
    /// Coordinates are [latitude, longitude].
    /// </summary>
    public class Point
    {
        [JsonProperty("type")]
        public string Type { get; set; }

        /// <summary>
        /// Binding does not require two entries, so reading [0] and [1] needs a null and length
        /// check.
        /// </summary>
        [JsonProperty("coordinates")]
        public List<double> Coordinates { get; set; }
    }

    public class Address
    {
        [JsonProperty("addressLine")]
        public string AddressLine { get; set; }

        [JsonProperty("adminDistrict")]
        public string AdminDistrict { get; set; }

        [JsonProperty("adminDistrict2")]
        public string AdminDistrict2 { get; set; }

        [JsonProperty("countryRegion")]
        public string CountryRegion { get; set; }

        [JsonProperty("formattedAddress")]
        public string FormattedAddress { get; set; }

        [JsonProperty("locality")]
        public string Locality { get; set; }

        [JsonProperty("postalCode")]
        public string PostalCode { get; set; }
    }

    public class RouteLeg
    {
        [JsonProperty("actualStart")]
        public Point ActualStart { get; set; }

        [JsonProperty("actualEnd")]
        public Point ActualEnd { get; set; }

        [JsonProperty("travelDistance")]
        public double TravelDistance { get; set; }

        [JsonProperty("travelDuration")]
        public double TravelDuration { get; set; }

        /// <summary>
        /// Null when absent; the steps keep the order of the JSON array.
        /// </summary>
        [JsonProperty("itineraryItems")]
        public List<ItineraryItem> ItineraryItems { get; set; }
    }

    public class ItineraryItem
    {
        [JsonProperty("instruction")]
        public Instruction Instruction { get; set; }

        [JsonProperty("maneuverPoint")]
        public Point ManeuverPoint { get; set; }

        [JsonProperty("travelDistance")]
        public double TravelDistance { get; set; }

        [JsonProperty("travelDuration")]
        public double TravelDuration { get; set; }

        [JsonProperty("compassDirection")]
        public string CompassDirection { get; set; }
    }

    public class Instruction
    {
        [JsonProperty("maneuverType")]
        public string ManeuverType { get; set; }

        [JsonProperty("text")]
        public string Text { get; set; }
    }

    /// <summary>
    /// An isochrone outline: rings of [latitude, longitude] pairs.
    /// </summary>
    public class Polygon
    {
        /// <summary>
        /// Three levels of nesting: the rings, the points of a ring, and the two numbers of each
        /// point.
        /// </summary>
        [JsonProperty("coordinates")]
        public List<List<List<double>>> Coordinates { get; set; }
    }

    public class SnappedPoint
    {
        [JsonProperty("coordinate")]
        public Coordinate Coordinate { get; set; }

        /// <summary>
        /// An int, so an absent index reads 0, the same as the first input point.
        /// </summary>
        [JsonProperty("index")]
        public int Index { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// In SpeedUnit; 0 when absent, which reads the same as a zero limit.
        /// </summary>
        [JsonProperty("speedLimit")]
        public double SpeedLimit { get; set; }

        [JsonProperty("speedUnit")]
        public string SpeedUnit { get; set; }
    }

    public class Coordinate
    {
        /// <summary>
        /// Named fields here, unlike the ordered coordinate list of Point.
        /// </summary>
        [JsonProperty("latitude")]
        public double Latitude { get; set; }

        [JsonProperty("longitude")]
        public double Longitude { get; set; }
    }
}

/*
 * Json.NET binds a Geocoding API reply to these classes by the snake_case names in the
 * JsonProperty attributes. Results is null when its key is absent. Each result nests its address
 * parts, a geometry holding the point, and its type tags.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform
{
    /// <summary>
    /// Root of a Geocoding API (geocode/json) reply.
    /// </summary>
    public class Geocode
    {
        [JsonProperty("results")]
        public List<GeocodeResult> Results { get; set; }

        /// <summary>
        /// Status text such as OK or ZERO_RESULTS; check it before reading Results.
        /// </summary>
        [JsonProperty("status")]
        public string Status { get; set; }

        /// <summary>
        /// Null unless the reply includes error_message.
        /// </summary>
        [JsonProperty("error_message")]
        public string ErrorMessage { get; set; }
    }

    public class GeocodeResult
    {
        [JsonProperty("address_components")]
        public List<AddressComponent> AddressComponents { get; set; }

        [JsonProperty("formatted_address")]
        public string FormattedAddress { get; set; }

        [JsonProperty("geometry")]
        public Geometry Geometry { get; set; }

        [JsonProperty("place_id")]
        public string PlaceId { get; set; }

        /// <summary>
        /// Type tags of the whole result, separate from the Types of each component.
        /// </summary>
        [JsonProperty("types")]
        public List<string> Types { get; set; }
    }

    /// <summary>
    /// One part of an address; Types says which part (street_number, route, locality,
    /// administrative_area_level_1, postal_code...).
    /// </summary>
    public class AddressComponent
    {
        [JsonProperty("long_name")]
        public string LongName { get; set; }

        /// <summary>
        /// A shorter form of the same part, such as a state abbreviation, where LongName holds the
        /// full name.
        /// </summary>
        [JsonProperty("short_name")]
        public string ShortName { get; set; }

        [JsonProperty("types")]
        public List<string> Types { get; set; }
    }

    public class Geometry
    {
        [JsonProperty("location")]
        public GeometryLocation Location { get; set; }

        /// <summary>
        /// ROOFTOP, RANGE_INTERPOLATED, GEOMETRIC_CENTER or APPROXIMATE.
        /// </summary>
        [JsonProperty("location_type")]
        public string LocationType { get; set; }
    }

    public class GeometryLocation
    {
        /// <summary>
        /// In degrees; 0 when absent, which is also a valid coordinate and so cannot mark a missing
        /// value.
        /// </summary>
        [JsonProperty("lat")]
        public double Lat { get; set; }

        [JsonProperty("lng")]
        public double Lng { get; set; }
    }
}

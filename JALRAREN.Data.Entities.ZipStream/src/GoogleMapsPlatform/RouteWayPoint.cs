using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform
{
    /// <summary>
    /// A Routes API waypoint: an address, a point, or both. It serializes as
    /// {"address": ..., "location": {"latLng": {...}}}, leaving out the part that is null.
    /// </summary>
    public class RouteWayPoint
    {
        [JsonProperty("address", NullValueHandling = NullValueHandling.Ignore)]
        public string Address { get; set; }

        [JsonIgnore]
        public LatLng LatLng { get; set; }

        [JsonProperty("location", NullValueHandling = NullValueHandling.Ignore)]
        private RouteLocation Location
        {
            get { return LatLng == null ? null : new RouteLocation { latLng = LatLng }; }
        }
    }

    public class LatLng
    {
        [JsonProperty("latitude")]
        public double Latitude { get; set; }

        [JsonProperty("longitude")]
        public double Longitude { get; set; }
    }
}

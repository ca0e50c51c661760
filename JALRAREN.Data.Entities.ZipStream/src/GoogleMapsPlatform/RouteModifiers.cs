/*
 * Route avoidances; both flags are always written and are false when not set.
 */
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform
{
    public class RouteModifiers
    {
        [JsonProperty("avoidTolls")]
        public bool AvoidTolls { get; set; }

        [JsonProperty("avoidHighways")]
        public bool AvoidHighways { get; set; }
    }
}

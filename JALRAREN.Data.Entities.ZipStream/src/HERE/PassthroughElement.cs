using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.HERE
{
    /// <summary>
    /// A via point the route passes through without stopping; offset is its index in the
    /// section's polyline.
    /// </summary>
    public class PassthroughElement
    {
        [JsonProperty("place")]
        public Place Place { get; set; }

        [JsonProperty("offset")]
        public int Offset { get; set; }
    }
}

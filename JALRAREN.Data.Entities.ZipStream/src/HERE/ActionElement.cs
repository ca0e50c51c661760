using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.HERE
{
    /// <summary>
    /// One manoeuvre of a route section. Length is in meters, duration in seconds, and offset is
    /// the index of its point in the section's polyline.
    /// </summary>
    public class ActionElement
    {
        [JsonProperty("action")]
        public string Action { get; set; }

        [JsonProperty("duration")]
        public double Duration { get; set; }

        [JsonProperty("length")]
        public double Length { get; set; }

        [JsonProperty("instruction")]
        public string Instruction { get; set; }

        [JsonProperty("offset")]
        public int Offset { get; set; }

        [JsonProperty("direction")]
        public string Direction { get; set; }

        [JsonProperty("severity")]
        public string Severity { get; set; }
    }
}

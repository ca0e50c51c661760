using System.Collections.Generic;
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.HERE
{
    /// <summary>
    /// Root of a routing (v8) reply.
    /// </summary>
    public class Route
    {
        [JsonProperty("routes")]
        public List<RouteElement> Routes { get; set; }
    }

    public class RouteElement
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("sections")]
        public List<SectionElement> Sections { get; set; }
    }

    /// <summary>
    /// One section of a route; a route through via points has one section per leg.
    /// </summary>
    public class SectionElement
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("type")]
        public string Type { get; set; }

        [JsonProperty("departure")]
        public RoutePlace Departure { get; set; }

        [JsonProperty("arrival")]
        public RoutePlace Arrival { get; set; }

        [JsonProperty("travelSummary")]
        public TravelSummary TravelSummary { get; set; }

        [JsonProperty("actions")]
        public List<ActionElement> Actions { get; set; }

        [JsonProperty("passthrough")]
        public List<PassthroughElement> PassThrough { get; set; }

        /// <summary>
        /// The section's shape in HERE's flexible polyline encoding.
        /// </summary>
        [JsonProperty("polyline")]
        public string Polyline { get; set; }
    }

    /// <summary>
    /// Length in meters and duration in seconds.
    /// </summary>
    public class TravelSummary
    {
        [JsonProperty("duration")]
        public double Duration { get; set; }

        [JsonProperty("length")]
        public double Length { get; set; }

        [JsonProperty("baseDuration")]
        public double BaseDuration { get; set; }
    }

    /// <summary>
    /// A section's departure or arrival: when, and where.
    /// </summary>
    public class RoutePlace
    {
        [JsonProperty("time")]
        public string Time { get; set; }

        [JsonProperty("place")]
        public Place Place { get; set; }
    }

    public class Place
    {
        [JsonProperty("type")]
        public string Type { get; set; }

        [JsonProperty("location")]
        public Position Location { get; set; }

        [JsonProperty("originalLocation")]
        public Position OriginalLocation { get; set; }
    }
}

using System.Collections.Generic;

namespace JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform
{
    /// <summary>
    /// A computed route as the client returns and caches it: start and end as "lat,lng",
    /// distance in miles and duration in seconds (as text).
    /// </summary>
    public class GeoRouteResponse
    {
        public string RouteStart { get; set; }
        public string RouteEnd { get; set; }
        public double TravelDistance { get; set; }
        public string TravelDuration { get; set; }
        public List<Leg> Legs { get; set; }
        public List<Step> Steps { get; set; }
    }
}

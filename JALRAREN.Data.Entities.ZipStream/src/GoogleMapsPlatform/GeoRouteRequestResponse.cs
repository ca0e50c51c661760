using System.Collections.Generic;

namespace JALRAREN.Data.Entities.ZipStream.GoogleMapsPlatform
{
    /// <summary>
    /// Reply of a Routes API computeRoutes request. Member names are the JSON names. Distances
    /// are in meters; durations are text such as "1234s".
    /// </summary>
    public class GeoRouteRequestResponse
    {
        public List<Route> routes { get; set; }
    }

    public class Route
    {
        public List<Leg> legs { get; set; }
        public int distanceMeters { get; set; }
        public string duration { get; set; }
        public string staticDuration { get; set; }
        public Polyline polyline { get; set; }
    }

    /// <summary>
    /// The part of a route between two waypoints.
    /// </summary>
    public class Leg
    {
        public int distanceMeters { get; set; }
        public string duration { get; set; }
        public string staticDuration { get; set; }
        public Polyline polyline { get; set; }
        public RouteLocation startLocation { get; set; }
        public RouteLocation endLocation { get; set; }
        public List<Step> steps { get; set; }
    }

    public class Step
    {
        public int distanceMeters { get; set; }
        public string staticDuration { get; set; }
        public Polyline polyline { get; set; }
        public RouteLocation startLocation { get; set; }
        public RouteLocation endLocation { get; set; }
        public NavigationInstruction navigationInstruction { get; set; }
        public string travelMode { get; set; }
    }

    public class RouteLocation
    {
        public LatLng latLng { get; set; }
    }

    public class Polyline
    {
        public string encodedPolyline { get; set; }
    }

    public class NavigationInstruction
    {
        public string maneuver { get; set; }
        public string instructions { get; set; }
    }
}

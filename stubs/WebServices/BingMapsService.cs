// Stands in for the Bing Maps REST services (dev.virtualearth.net/REST/v1): Locations (by query,
// by address parts, by point), Routes (Driving/Walking/Transit), Routes/Isochrones,
// Routes/SnapToRoad and Imagery/Map (blank PNGs), answered from the list of places.
using System;
using System.Collections.Generic;
using System.Linq;

namespace WebServices
{
    internal class BingMapsService
    {
        private const string Schema = ":http://schemas.microsoft.com/search/local/ws/rest/v1";
        private readonly StandInServer server;

        public BingMapsService(StandInServer server)
        {
            this.server = server;
        }

        public Reply Answer(Call call)
        {
            if (!server.KeyOk(call["key"]))
                return Reply.Json(new Dictionary<string, object>
                {
                    ["authenticationResultCode"] = "InvalidCredentials",
                    ["errorDetails"] = new[] { "Access was denied. You may have entered your credentials incorrectly, or you might not have access to the requested resource or operation." },
                    ["resourceSets"] = new object[0],
                    ["statusCode"] = 401,
                    ["statusDescription"] = "Unauthorized"
                }, 401);

            var parts = call.Path.Trim('/').Split('/');
            string service = parts.Length > 2 ? parts[2].ToLowerInvariant() : "";
            string sub = parts.Length > 3 ? parts[3] : "";

            if (service == "locations" && sub.Length > 0)
            {
                // Any valid point gives the nearest listed place, however far away, as an address
                // with score 1 and so High confidence; the Bing service reverse-geocodes what lies
                // at the point itself.
                if (!Places.TryPoint(sub, out double lat, out double lng))
                    return Error(400, "The point is not valid.");
                var p = Places.Nearest(lat, lng);
                return Resources(Location(new Match { Place = p, Level = "address", Score = 1 }));
            }
            if (service == "locations")
            {
                string text = call["query"].Length > 0 ? call["query"]
                    : string.Join(", ", new[] { "addressLine", "locality", "adminDistrict", "postalCode" }.Select(n => call[n]).Where(v => v.Length > 0));
                var m = Places.Find(text);
                return m == null ? Resources() : Resources(Location(m));
            }
            if (service == "routes" && sub.Equals("Isochrones", StringComparison.OrdinalIgnoreCase))
                return Isochrone(call);
            if (service == "routes" && sub.Equals("SnapToRoad", StringComparison.OrdinalIgnoreCase))
                return SnapToRoad(call);
            // Walking and Transit give the same straight legs and durations as Driving, labelled
            // only with the mode, whereas the Bing service plans each mode over its own network.
            if (service == "routes")
                return Route(call, sub.Length > 0 ? sub : "Driving");
            if (service == "imagery")
            {
                // Only the map size ms is read, so the imagery set, centre, zoom and pushpins in
                // the path and query change nothing in the picture.
                var size = (call["ms"].Length > 0 ? call["ms"] : "350,350").Split(',');
                return Reply.Png(int.Parse(size[0]), int.Parse(size[1]));
            }
            return Error(404, "The resource is not found.");
        }

        private static Reply Error(int status, string detail) =>
            Reply.Json(new Dictionary<string, object>
            {
                ["authenticationResultCode"] = "ValidCredentials",
                ["errorDetails"] = new[] { detail },
                ["resourceSets"] = new object[0],
                ["statusCode"] = status,
                ["statusDescription"] = status == 404 ? "Not Found" : "Bad Request"
            }, status);

        private static Reply Resources(params object[] resources) =>
            Reply.Json(new Dictionary<string, object>
            {
                ["authenticationResultCode"] = "ValidCredentials",
                ["copyright"] = "Local stand-in data",
                ["resourceSets"] = new[] { new { estimatedTotal = resources.Length, resources } },
                ["statusCode"] = 200,
                ["statusDescription"] = "OK",
                ["traceId"] = Guid.NewGuid().ToString("N")
            });

        private static object Point(double lat, double lng) => new { type = "Point", coordinates = new[] { lat, lng } };

        private static double[] Box(double lat, double lng, double miles) =>
            new[] { Places.Offset(lat, lng, miles, 180)[0], Places.Offset(lat, lng, miles, 270)[1], Places.Offset(lat, lng, miles, 0)[0], Places.Offset(lat, lng, miles, 90)[1] };

        private static object Location(Match m)
        {
            var p = m.Place;
            bool address = m.Level == "address", postal = address || m.Level == "postal", city = postal || m.Level == "city";
            var where = new Dictionary<string, object>
            {
                ["adminDistrict"] = p.State,
                ["countryRegion"] = "United States",
                ["formattedAddress"] = Places.Label(m)
            };
            if (address) where["addressLine"] = p.Street;
            if (city) { where["adminDistrict2"] = p.County + " County"; where["locality"] = p.City; }
            if (postal) where["postalCode"] = p.Zip;
            return new Dictionary<string, object>
            {
                ["__type"] = "Location" + Schema,
                ["bbox"] = Box(p.Latitude, p.Longitude, address ? 0.1 : postal ? 3 : city ? 10 : 200),
                ["name"] = Places.Label(m),
                ["point"] = Point(p.Latitude, p.Longitude),
                ["address"] = where,
                ["confidence"] = m.Score >= 0.9 ? "High" : m.Score >= 0.5 ? "Medium" : "Low",
                ["entityType"] = address ? "Address" : postal ? "Postcode1" : city ? "PopulatedPlace" : "AdminDivision1",
                ["geocodePoints"] = new[] { new { type = "Point", coordinates = new[] { p.Latitude, p.Longitude }, calculationMethod = address ? "Rooftop" : "Interpolation", usageTypes = new[] { "Display", "Route" } } },
                ["matchCodes"] = new[] { m.Score >= 0.5 ? "Good" : "Ambiguous" }
            };
        }

        /// <summary>Great-circle legs between the waypoints wp.0, wp.1, ... in the unit du.</summary>
        private static Reply Route(Call call, string mode)
        {
            var stops = new List<Stop>();
            for (int i = 0; call["wp." + i].Length > 0; i++)
            {
                var stop = Places.Resolve(call["wp." + i]);
                if (stop == null)
                    return Error(404, "One or more locations specified in the waypoint parameter are invalid or require more information.");
                stops.Add(stop);
            }
            if (stops.Count < 2)
                return Error(400, "At least two waypoints are required.");

            bool miles = call["du"].StartsWith("mi", StringComparison.OrdinalIgnoreCase);
            double unit = miles ? 1 : Places.MetersPerMile / 1000;
            var legs = new List<object>();
            double totalDistance = 0, totalDuration = 0;
            for (int i = 0; i + 1 < stops.Count; i++)
            {
                Stop a = stops[i], b = stops[i + 1];
                double legMiles = Places.Miles(a, b), distance = Math.Round(legMiles * unit, 3), duration = Places.Seconds(legMiles);
                totalDistance += distance;
                totalDuration += duration;
                // Each leg gets a single DepartStart item, and the last leg an ArriveFinish as
                // well, with no turns between them, unlike the Bing service's maneuver-by-maneuver
                // itinerary.
                var items = new List<object>
                {
                    new
                    {
                        instruction = new { maneuverType = "DepartStart", text = "Head toward " + b.Label },
                        maneuverPoint = Point(a.Latitude, a.Longitude),
                        travelDistance = distance, travelDuration = duration, travelMode = mode
                    }
                };
                if (i + 2 == stops.Count)
                    items.Add(new
                    {
                        instruction = new { maneuverType = "ArriveFinish", text = "Arrive at " + b.Label },
                        maneuverPoint = Point(b.Latitude, b.Longitude),
                        travelDistance = 0.0, travelDuration = 0.0, travelMode = mode
                    });
                legs.Add(new
                {
                    actualStart = Point(a.Latitude, a.Longitude),
                    actualEnd = Point(b.Latitude, b.Longitude),
                    itineraryItems = items,
                    routeSubLegs = new[]
                    {
                        new
                        {
                            startWaypoint = new { type = "Point", coordinates = new[] { a.Latitude, a.Longitude }, description = a.Label, isVia = false, routePathIndex = 0 },
                            endWaypoint = new { type = "Point", coordinates = new[] { b.Latitude, b.Longitude }, description = b.Label, isVia = false, routePathIndex = 1 },
                            travelDistance = distance, travelDuration = duration
                        }
                    },
                    travelDistance = distance,
                    travelDuration = duration
                });
            }
            // travelDurationTraffic repeats travelDuration and both traffic fields are fixed at
            // None, whereas the Bing service estimates traffic for these fields.
            return Resources(new Dictionary<string, object>
            {
                ["__type"] = "Route" + Schema,
                ["bbox"] = new[] { stops.Min(s => s.Latitude), stops.Min(s => s.Longitude), stops.Max(s => s.Latitude), stops.Max(s => s.Longitude) },
                ["distanceUnit"] = miles ? "Mile" : "Kilometer",
                ["durationUnit"] = "Second",
                ["routeLegs"] = legs,
                ["trafficCongestion"] = "None",
                ["trafficDataUsed"] = "None",
                ["travelDistance"] = Math.Round(totalDistance, 3),
                ["travelDuration"] = totalDuration,
                ["travelDurationTraffic"] = totalDuration,
                ["travelMode"] = mode
            });
        }

        /// <summary>A circle of 36 points: the distance reachable in maxTime at the set speed, capped by maxDistance.</summary>
        private static Reply Isochrone(Call call)
        {
            var origin = Places.Resolve(call["waypoint"]);
            if (origin == null)
                return Error(404, "The waypoint is invalid or requires more information.");
            double seconds = double.Parse(call["maxTime"]) * (call["timeUnit"].StartsWith("min", StringComparison.OrdinalIgnoreCase) ? 60 : 1);
            double miles = seconds / 3600 * StandInServer.SpeedMph;
            if (double.TryParse(call["maxDistance"], out double maxDistance) && maxDistance > 0)
                miles = Math.Min(miles, call["distanceUnit"].StartsWith("mi", StringComparison.OrdinalIgnoreCase) ? maxDistance : maxDistance * 1000 / Places.MetersPerMile);
            var ring = Enumerable.Range(0, 37).Select(i => Places.Offset(origin.Latitude, origin.Longitude, miles, i * 10 % 360)).ToArray();
            return Resources(new Dictionary<string, object>
            {
                ["__type"] = "IsochroneResponse" + Schema,
                ["origin"] = new { latitude = origin.Latitude, longitude = origin.Longitude },
                ["polygons"] = new[] { new { coordinates = new[] { ring } } }
            });
        }

        /// <summary>There are no roads: each point stays where it is, named after the street of a place within half a mile.</summary>
        private static Reply SnapToRoad(Call call)
        {
            bool kph = !call["speedUnit"].Equals("mph", StringComparison.OrdinalIgnoreCase);
            double limit = Math.Round(kph ? StandInServer.SpeedMph * Places.MetersPerMile / 1000 : StandInServer.SpeedMph);
            var points = new List<object>();
            foreach (var text in call["points"].Split(';'))
            {
                if (!Places.TryPoint(text, out double lat, out double lng))
                    return Error(400, "One or more points are invalid.");
                var near = Places.Nearest(lat, lng);
                points.Add(new
                {
                    coordinate = new { latitude = lat, longitude = lng },
                    index = points.Count,
                    name = Places.Miles(lat, lng, near.Latitude, near.Longitude) <= 0.5 ? near.StreetName : "",
                    speedLimit = limit,
                    speedUnit = kph ? "KPH" : "MPH",
                    truckSpeedLimit = limit
                });
            }
            return Resources(new Dictionary<string, object>
            {
                ["__type"] = "SnapToRoadResponse" + Schema,
                ["snappedPoints"] = points
            });
        }
    }
}

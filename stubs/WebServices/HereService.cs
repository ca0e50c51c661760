// Stands in for the HERE services: Geocoding & Search v7 (geocode.search.hereapi.com /v1/geocode
// and /v1/revgeocode), Routing v8 (router.hereapi.com /v8/routes) and Map Image v3
// (maps.hereapi.com /mia/v3/..., blank PNGs), answered from the list of places. Route polylines are
// encoded the way the client's own polyline helpers read them (precision 5).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace WebServices
{
    internal class HereService
    {
        private readonly StandInServer server;

        public HereService(StandInServer server)
        {
            this.server = server;
        }

        public Reply Answer(string host, Call call)
        {
            if (!server.KeyOk(call["apikey"]))
                return Reply.Json(new { error = "Unauthorized", error_description = "apiKey invalid. apiKey not found." }, 401);

            string path = call.Path.ToLowerInvariant();
            if (host == "geocode.search.hereapi.com" && path == "/v1/geocode")
            {
                var m = Places.Find(call["q"]);
                // At most one item comes back, while the Geocoding and Search API can return
                // several ranked candidates.
                return Reply.Json(new { items = m == null ? new object[0] : new[] { Item(m, null) } });
            }
            if (host == "geocode.search.hereapi.com" && path == "/v1/revgeocode")
            {
                if (!Places.TryPoint(call["at"], out double lat, out double lng))
                    return Malformed("'at' must be a latitude,longitude pair");
                var p = Places.Nearest(lat, lng);
                return Reply.Json(new { items = new[] { Item(new Match { Place = p, Level = "address", Score = 1 }, Math.Round(Places.Miles(lat, lng, p.Latitude, p.Longitude) * Places.MetersPerMile)) } });
            }
            if (host == "router.hereapi.com" && path == "/v8/routes")
                return Route(call);
            if (host == "maps.hereapi.com")
            {
                var size = call.Path.Split('/').FirstOrDefault(s => Regex.IsMatch(s, @"^\d+x\d+$"));
                if (size == null)
                    return Malformed("the image size is missing");
                return Reply.Png(int.Parse(size.Split('x')[0]), int.Parse(size.Split('x')[1]));
            }
            return Reply.Json(new { title = "Not found", status = 404 }, 404);
        }

        private static Reply Malformed(string cause) =>
            Reply.Json(new { title = "Malformed request", status = 400, code = "E605001", cause }, 400);

        private static object Item(Match m, double? distance)
        {
            var p = m.Place;
            bool address = m.Level == "address", postal = address || m.Level == "postal", city = postal || m.Level == "city";
            string label = (address ? p.Street + ", " : "") + (city ? p.City + ", " : "") + p.State + (postal ? " " + p.Zip : "") + ", United States";
            var where = new Dictionary<string, object>
            {
                ["label"] = label,
                ["countryCode"] = "USA",
                ["countryName"] = "United States",
                ["stateCode"] = p.State,
                ["state"] = p.State
            };
            if (city) { where["county"] = p.County; where["city"] = p.City; }
            if (address) { where["street"] = p.StreetName; where["houseNumber"] = p.HouseNumber; }
            if (postal) where["postalCode"] = p.Zip;
            double span = address ? 0.1 : postal ? 3 : city ? 10 : 200;
            var item = new Dictionary<string, object>
            {
                ["title"] = label,
                ["id"] = "local:" + p.Zip + ":" + m.Level,
                ["resultType"] = address ? "houseNumber" : postal ? "postalCodePoint" : city ? "locality" : "administrativeArea",
                ["address"] = where,
                ["position"] = new { lat = p.Latitude, lng = p.Longitude },
                ["mapView"] = new
                {
                    west = Places.Offset(p.Latitude, p.Longitude, span, 270)[1], south = Places.Offset(p.Latitude, p.Longitude, span, 180)[0],
                    east = Places.Offset(p.Latitude, p.Longitude, span, 90)[1], north = Places.Offset(p.Latitude, p.Longitude, span, 0)[0]
                }
            };
            if (distance.HasValue)
                item["distance"] = distance.Value;
            else
                item["scoring"] = new { queryScore = m.Score };
            return item;
        }

        private static object Place(Stop s) => new { type = "place", location = new { lat = s.Latitude, lng = s.Longitude } };

        /// <summary>
        /// Great-circle legs from origin through the via points to destination. A via point with
        /// "!passThrough=true" stays inside its section (listed under passthrough); any other via
        /// point ends a section.
        /// </summary>
        private static Reply Route(Call call)
        {
            var stops = new List<Stop>();
            var passThrough = new List<bool>();
            var texts = new List<string> { call["origin"] };
            texts.AddRange(call.Query.GetValues("via") ?? new string[0]);
            texts.Add(call["destination"]);
            foreach (var text in texts)
            {
                var parts = text.Split('!');
                if (!Places.TryPoint(parts[0], out double lat, out double lng))
                    return Malformed("'" + text + "' is not a latitude,longitude pair");
                stops.Add(new Stop { Latitude = lat, Longitude = lng, Label = parts[0] });
                passThrough.Add(parts.Skip(1).Any(o => o.Equals("passThrough=true", StringComparison.OrdinalIgnoreCase)));
            }

            var sections = new List<object>();
            int first = 0;
            for (int i = 1; i < stops.Count; i++)
            {
                if (i < stops.Count - 1 && passThrough[i])
                    continue;
                var points = stops.Skip(first).Take(i - first + 1).ToList();
                var actions = new List<object>();
                double meters = 0, seconds = 0;
                for (int j = 0; j + 1 < points.Count; j++)
                {
                    double miles = Places.Miles(points[j], points[j + 1]);
                    actions.Add(new
                    {
                        action = j == 0 ? "depart" : "continue",
                        duration = Places.Seconds(miles),
                        length = Math.Round(miles * Places.MetersPerMile),
                        instruction = "Head toward " + points[j + 1].Label + ".",
                        offset = j
                    });
                    meters += Math.Round(miles * Places.MetersPerMile);
                    seconds += Places.Seconds(miles);
                }
                actions.Add(new { action = "arrive", duration = 0.0, length = 0.0, instruction = "Arrive at " + points.Last().Label + ".", offset = points.Count - 1 });
                sections.Add(new
                {
                    id = "section-" + sections.Count,
                    type = "vehicle",
                    actions,
                    departure = new { place = Place(points[0]) },
                    arrival = new { place = Place(points.Last()) },
                    travelSummary = new { duration = seconds, length = meters, baseDuration = seconds },
                    polyline = Places.Polyline(points),
                    passthrough = Enumerable.Range(1, points.Count - 2).Select(k => new { place = Place(points[k]), offset = k }).ToArray(),
                    transport = new { mode = call["transportMode"].Length > 0 ? call["transportMode"] : "car" }
                });
                first = i;
            }
            return Reply.Json(new { routes = new[] { new { id = Guid.NewGuid().ToString(), sections } } });
        }
    }
}

// Stands in for the Google Maps Platform services: Geocoding (maps/api/geocode/json, by address
// or latlng), Directions (maps/api/directions/json), Static Maps (maps/api/staticmap, blank PNGs)
// and Routes (routes.googleapis.com directions/v2:computeRoutes), answered from the list of places.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json.Linq;

namespace WebServices
{
    /// <summary>
    /// Reverse geocoding here gives one address-level result for the nearest place, however far
    /// away it is, while the Geocoding API returns several results at different levels for a
    /// latlng.
    /// </summary>
    internal class GoogleService
    {
        private readonly StandInServer server;

        public GoogleService(StandInServer server)
        {
            this.server = server;
        }

        public Reply Answer(string host, Call call)
        {
            bool keyOk = server.KeyOk(call["key"]);
            if (host == "routes.googleapis.com")
                return keyOk ? ComputeRoutes(call) : RoutesError(400, "API key not valid. Please pass a valid API key.", "INVALID_ARGUMENT");

            string path = call.Path.ToLowerInvariant();
            if (path.StartsWith("/maps/api/staticmap"))
            {
                if (!keyOk)
                    return Reply.Text("The Google Maps Platform server rejected your request. The provided API key is invalid.", 403);
                var size = call["size"].Split('x');
                return size.Length == 2 ? Reply.Png(int.Parse(size[0]), int.Parse(size[1])) : Reply.Text("The size parameter is missing or invalid.", 400);
            }
            if (!keyOk)
                return Reply.Json(new Dictionary<string, object> { ["error_message"] = "The provided API key is invalid.", ["results"] = new object[0], ["routes"] = new object[0], ["status"] = "REQUEST_DENIED" });
            if (path.StartsWith("/maps/api/geocode/json"))
                return Geocode(call);
            if (path.StartsWith("/maps/api/directions/json"))
                return Directions(call);
            return Reply.Text("Not found", 404);
        }

        private static Reply Geocode(Call call)
        {
            Match m;
            if (call["latlng"].Length > 0)
            {
                if (!Places.TryPoint(call["latlng"], out double lat, out double lng))
                    return Reply.Json(new { results = new object[0], status = "INVALID_REQUEST" });
                m = new Match { Place = Places.Nearest(lat, lng), Level = "address", Score = 1 };
            }
            else
                m = Places.Find(call["address"]);
            if (m == null)
                return Reply.Json(new { results = new object[0], status = "ZERO_RESULTS" });

            var p = m.Place;
            bool address = m.Level == "address", postal = address || m.Level == "postal", city = postal || m.Level == "city";
            var parts = new List<object>();
            Action<string, string, string[]> add = (l, s, types) => parts.Add(new { long_name = l, short_name = s, types });
            if (address)
            {
                add(p.HouseNumber, p.HouseNumber, new[] { "street_number" });
                add(p.StreetName, p.StreetName, new[] { "route" });
            }
            if (city)
            {
                add(p.City, p.City, new[] { "locality", "political" });
                add(p.County + " County", p.County + " County", new[] { "administrative_area_level_2", "political" });
            }
            add(p.State, p.State, new[] { "administrative_area_level_1", "political" });
            add("United States", "US", new[] { "country", "political" });
            if (postal)
                add(p.Zip, p.Zip, new[] { "postal_code" });
            if (address && p.Zip4.Length > 0)
                add(p.Zip4, p.Zip4, new[] { "postal_code_suffix" });

            double span = address ? 0.1 : postal ? 3 : city ? 10 : 200;
            var result = new Dictionary<string, object>
            {
                ["address_components"] = parts,
                ["formatted_address"] = Places.Label(m) + ", USA",
                ["geometry"] = new
                {
                    location = new { lat = p.Latitude, lng = p.Longitude },
                    location_type = address ? "ROOFTOP" : "APPROXIMATE",
                    viewport = new { northeast = LatLng(Places.Offset(p.Latitude, p.Longitude, span, 45)), southwest = LatLng(Places.Offset(p.Latitude, p.Longitude, span, 225)) }
                },
                ["place_id"] = "local-" + p.Zip + "-" + m.Level,
                ["types"] = address ? new[] { "street_address" } : postal ? new[] { "postal_code" } : city ? new[] { "locality", "political" } : new[] { "administrative_area_level_1", "political" }
            };
            if (m.Score < 1)
                result["partial_match"] = true;
            return Reply.Json(new { results = new[] { result }, status = "OK" });
        }

        private static object LatLng(double[] point) => new { lat = point[0], lng = point[1] };

        private static string MilesText(double miles) => miles.ToString("0.#", CultureInfo.InvariantCulture) + " mi";

        private static string DurationText(double seconds) =>
            seconds >= 3600 ? $"{(int)(seconds / 3600)} hours {(int)(seconds % 3600 / 60)} mins" : $"{Math.Max(1, (int)Math.Round(seconds / 60))} mins";

        /// <summary>Legs from origin through the waypoints (in the order given) to destination.</summary>
        private static Reply Directions(Call call)
        {
            var texts = new List<string> { call["origin"] };
            // An optimize: flag is dropped and the waypoints keep their given order, so
            // waypoint_order below always lists them unchanged, unlike the Directions API, which
            // reorders waypoints when asked to optimize.
            texts.AddRange(call["waypoints"].Split('|').Where(w => w.Length > 0 && !w.StartsWith("optimize:")));
            texts.Add(call["destination"]);
            var stops = texts.Select(Places.Resolve).ToList();
            var geocoded = stops.Select(s => new { geocoder_status = s == null ? "ZERO_RESULTS" : "OK" });
            if (stops.Contains(null))
                return Reply.Json(new { geocoded_waypoints = geocoded, routes = new object[0], status = "NOT_FOUND" });

            var legs = new List<object>();
            for (int i = 0; i + 1 < stops.Count; i++)
            {
                Stop a = stops[i], b = stops[i + 1];
                double miles = Places.Miles(a, b), seconds = Places.Seconds(miles);
                var distance = new { text = MilesText(miles), value = (int)Math.Round(miles * Places.MetersPerMile) };
                var duration = new { text = DurationText(seconds), value = (int)seconds };
                // Each leg holds a single straight step, while the Directions API splits a leg
                // into many turn-by-turn steps.
                legs.Add(new
                {
                    distance, duration,
                    start_address = a.Label, end_address = b.Label,
                    start_location = new { lat = a.Latitude, lng = a.Longitude },
                    end_location = new { lat = b.Latitude, lng = b.Longitude },
                    steps = new[]
                    {
                        new
                        {
                            distance, duration,
                            start_location = new { lat = a.Latitude, lng = a.Longitude },
                            end_location = new { lat = b.Latitude, lng = b.Longitude },
                            html_instructions = "Head toward " + b.Label,
                            polyline = new { points = Places.Polyline(new[] { a, b }) },
                            travel_mode = "DRIVING"
                        }
                    }
                });
            }
            return Reply.Json(new
            {
                geocoded_waypoints = geocoded,
                routes = new[]
                {
                    new
                    {
                        legs,
                        overview_polyline = new { points = Places.Polyline(stops) },
                        summary = "Great-circle legs at " + StandInServer.SpeedMph + " mph",
                        waypoint_order = Enumerable.Range(0, stops.Count - 2).ToArray()
                    }
                },
                status = "OK"
            });
        }

        private static Reply RoutesError(int code, string message, string status) =>
            Reply.Json(new { error = new { code, message, status } }, code);

        /// <summary>A waypoint of the request body: {"address": ...} or {"location": {"latLng": {...}}}.</summary>
        private static Stop WayPoint(JToken wp)
        {
            if (wp?["address"] != null)
                return Places.Resolve((string)wp["address"]);
            var latLng = wp?["location"]?["latLng"];
            return latLng == null ? null : new Stop
            {
                Latitude = (double)latLng["latitude"],
                Longitude = (double)latLng["longitude"],
                Label = string.Format(CultureInfo.InvariantCulture, "{0},{1}", (double)latLng["latitude"], (double)latLng["longitude"])
            };
        }

        private static object Location(Stop s) => new { latLng = new { latitude = s.Latitude, longitude = s.Longitude } };

        /// <summary>
        /// No field mask is read or applied, so the full route is always returned, while the Routes
        /// API rejects a request that has no field mask and returns only the fields the mask names.
        /// </summary>
        private static Reply ComputeRoutes(Call call)
        {
            JObject body;
            try { body = JObject.Parse(call.Body); }
            catch (Exception) { return RoutesError(400, "Invalid JSON payload received.", "INVALID_ARGUMENT"); }
            var points = new List<JToken> { body["origin"] };
            if (body["intermediates"] is JArray intermediates)
                points.AddRange(intermediates);
            points.Add(body["destination"]);
            if (body["origin"] == null || body["destination"] == null)
                return RoutesError(400, "Origin and destination must be set.", "INVALID_ARGUMENT");
            // Only address and location.latLng waypoints resolve, so a placeId waypoint gives null
            // and a 404 here, and every intermediate ends a leg even when marked via, while the
            // Routes API accepts place ids and folds via points into the surrounding leg.
            var stops = points.Select(WayPoint).ToList();
            if (stops.Contains(null))
                return RoutesError(404, "A waypoint could not be found.", "NOT_FOUND");

            var legs = new List<object>();
            double totalMiles = 0, totalSeconds = 0;
            for (int i = 0; i + 1 < stops.Count; i++)
            {
                Stop a = stops[i], b = stops[i + 1];
                double miles = Places.Miles(a, b);
                totalMiles += miles;
                totalSeconds += Places.Seconds(miles);
                string duration = Places.Seconds(miles) + "s", line = Places.Polyline(new[] { a, b });
                int meters = (int)Math.Round(miles * Places.MetersPerMile);
                legs.Add(new
                {
                    distanceMeters = meters, duration, staticDuration = duration,
                    polyline = new { encodedPolyline = line },
                    startLocation = Location(a), endLocation = Location(b),
                    steps = new[]
                    {
                        new
                        {
                            distanceMeters = meters, staticDuration = duration,
                            polyline = new { encodedPolyline = line },
                            startLocation = Location(a), endLocation = Location(b),
                            navigationInstruction = new { maneuver = "DEPART", instructions = "Head toward " + b.Label },
                            travelMode = "DRIVE"
                        }
                    },
                    localizedValues = new { distance = new { text = MilesText(miles) }, duration = new { text = DurationText(Places.Seconds(miles)) } }
                });
            }
            string total = totalSeconds + "s";
            return Reply.Json(new
            {
                routes = new[]
                {
                    new
                    {
                        legs,
                        distanceMeters = (int)Math.Round(totalMiles * Places.MetersPerMile),
                        duration = total, staticDuration = total,
                        polyline = new { encodedPolyline = Places.Polyline(stops) },
                        description = "Great-circle legs at " + StandInServer.SpeedMph + " mph",
                        localizedValues = new { distance = new { text = MilesText(totalMiles) }, duration = new { text = DurationText(totalSeconds) } }
                    }
                }
            });
        }
    }
}

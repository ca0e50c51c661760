// Stands in for the map data behind the web map services (Bing Maps, Google, HERE, the geodata
// service): the shared list of places in stubs/places.csv, a geocoder over it, nearest-place
// lookup, great-circle distances, encoded polylines and blank map images.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace WebServices
{
    internal class Place
    {
        public string Zip, Zip4 = "", City, State, County, Street;
        public double Latitude, Longitude;

        public string HouseNumber => Street.Split(' ')[0];
        public string StreetName => Street.Substring(HouseNumber.Length).Trim();
    }

    /// <summary>
    /// A geocoding result. Level is "address", "postal", "city" or "state" (the most exact part of
    /// the text that matched); Score is the share of the text's words that the place explains.
    /// </summary>
    internal class Match
    {
        public Place Place;
        public string Level;
        public double Score;
    }

    /// <summary>A route stop: a point and the text it came from.</summary>
    internal class Stop
    {
        public double Latitude, Longitude;
        public string Label;
    }

    internal static class Places
    {
        public const double EarthRadiusMiles = 3958.8;
        public const double MetersPerMile = 1609.344;
        private static List<Place> all;

        public static List<Place> All
        {
            get
            {
                if (all == null)
                {
                    string folder = Path.GetDirectoryName(new Uri(typeof(Places).Assembly.CodeBase).LocalPath);
                    var lines = File.ReadAllLines(Path.Combine(folder, "places.csv")).Where(l => l.Trim().Length > 0).ToList();
                    var head = lines[0].Split(',').ToList();
                    Func<string[], string, string> col = (f, name) => head.IndexOf(name) >= 0 && head.IndexOf(name) < f.Length ? f[head.IndexOf(name)].Trim() : "";
                    all = lines.Skip(1).Select(l => l.Split(',')).Select(f => new Place
                    {
                        Zip = col(f, "Zip"), Zip4 = col(f, "Zip4"), City = col(f, "City"), State = col(f, "State"),
                        County = col(f, "County"), Street = col(f, "Street"),
                        Latitude = double.Parse(col(f, "Latitude"), CultureInfo.InvariantCulture),
                        Longitude = double.Parse(col(f, "Longitude"), CultureInfo.InvariantCulture)
                    }).ToList();
                }
                return all;
            }
        }

        /// <summary>Lower-case words of the text; punctuation separates words.</summary>
        public static List<string> Words(string text)
        {
            var sb = new StringBuilder();
            foreach (char c in (text ?? "").ToLowerInvariant())
                sb.Append(char.IsLetterOrDigit(c) ? c : ' ');
            return sb.ToString().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).ToList();
        }

        /// <summary>
        /// The place the text names best: its street line scores 8, its ZIP 4, its city 2 and its
        /// state 1; the highest total wins (the first in the list on a tie). Null when nothing matches.
        /// </summary>
        public static Match Find(string text)
        {
            var words = Words(text).Where(w => w != "us" && w != "usa").ToList();
            string joined = " " + string.Join(" ", words) + " ";
            Match best = null;
            int bestScore = 0;
            foreach (var p in All)
            {
                var used = new List<string>();
                Func<string, bool> has = part =>
                {
                    var pw = Words(part);
                    bool found = pw.Count > 0 && joined.Contains(" " + string.Join(" ", pw) + " ");
                    if (found) used.AddRange(pw);
                    return found;
                };
                bool street = has(p.Street), zip = has(p.Zip), city = has(p.City), state = has(p.State);
                int score = (street ? 8 : 0) + (zip ? 4 : 0) + (city ? 2 : 0) + (state ? 1 : 0);
                if (score > bestScore)
                {
                    bestScore = score;
                    best = new Match
                    {
                        Place = p,
                        Level = street ? "address" : zip ? "postal" : city ? "city" : "state",
                        Score = Math.Round(Math.Min(1.0, used.Distinct().Count() / (double)words.Distinct().Count()), 2)
                    };
                }
            }
            return best;
        }

        public static bool TryPoint(string text, out double latitude, out double longitude)
        {
            latitude = longitude = 0;
            var parts = (text ?? "").Split(',');
            return parts.Length == 2
                && double.TryParse(parts[0].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out latitude)
                && double.TryParse(parts[1].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out longitude)
                && Math.Abs(latitude) <= 90 && Math.Abs(longitude) <= 180;
        }

        /// <summary>A "lat,lng" point as given, or the place the text names; null when neither.</summary>
        public static Stop Resolve(string text)
        {
            if (TryPoint(text, out double lat, out double lng))
                return new Stop { Latitude = lat, Longitude = lng, Label = text.Trim() };
            var m = Find(text);
            return m == null ? null : new Stop { Latitude = m.Place.Latitude, Longitude = m.Place.Longitude, Label = Label(m) };
        }

        public static Place Nearest(double latitude, double longitude)
        {
            return All.OrderBy(p => Miles(latitude, longitude, p.Latitude, p.Longitude)).First();
        }

        public static double Miles(double lat1, double lon1, double lat2, double lon2)
        {
            double rad = Math.PI / 180, dLat = (lat2 - lat1) * rad, dLon = (lon2 - lon1) * rad;
            double h = Math.Pow(Math.Sin(dLat / 2), 2) + Math.Cos(lat1 * rad) * Math.Cos(lat2 * rad) * Math.Pow(Math.Sin(dLon / 2), 2);
            return 2 * EarthRadiusMiles * Math.Asin(Math.Min(1, Math.Sqrt(h)));
        }

        public static double Miles(Stop a, Stop b) => Miles(a.Latitude, a.Longitude, b.Latitude, b.Longitude);

        /// <summary>Seconds to cover the miles at the set speed.</summary>
        public static double Seconds(double miles) => Math.Round(miles / StandInServer.SpeedMph * 3600);

        /// <summary>The text of the matched place down to the matched level, e.g. "Austin, TX".</summary>
        public static string Label(Match m)
        {
            var p = m.Place;
            switch (m.Level)
            {
                case "address": return $"{p.Street}, {p.City}, {p.State} {p.Zip}";
                case "postal": return $"{p.City}, {p.State} {p.Zip}";
                case "city": return $"{p.City}, {p.State}";
                default: return p.State;
            }
        }

        /// <summary>The point at the given distance and bearing (degrees) from a point.</summary>
        public static double[] Offset(double latitude, double longitude, double miles, double bearing)
        {
            double rad = Math.PI / 180, d = miles / EarthRadiusMiles, b = bearing * rad, lat1 = latitude * rad, lon1 = longitude * rad;
            double lat2 = Math.Asin(Math.Sin(lat1) * Math.Cos(d) + Math.Cos(lat1) * Math.Sin(d) * Math.Cos(b));
            double lon2 = lon1 + Math.Atan2(Math.Sin(b) * Math.Sin(d) * Math.Cos(lat1), Math.Cos(d) - Math.Sin(lat1) * Math.Sin(lat2));
            return new[] { Math.Round(lat2 / rad, 6), Math.Round(lon2 / rad, 6) };
        }

        /// <summary>The encoded polyline (precision 5) through the stops.</summary>
        public static string Polyline(IEnumerable<Stop> stops)
        {
            var sb = new StringBuilder();
            int prevLat = 0, prevLng = 0;
            foreach (var s in stops)
            {
                int lat = (int)Math.Round(s.Latitude * 1e5), lng = (int)Math.Round(s.Longitude * 1e5);
                Encode(sb, lat - prevLat);
                Encode(sb, lng - prevLng);
                prevLat = lat;
                prevLng = lng;
            }
            return sb.ToString();
        }

        private static void Encode(StringBuilder sb, int value)
        {
            int v = value < 0 ? ~(value << 1) : value << 1;
            while (v >= 0x20)
            {
                sb.Append((char)((0x20 | (v & 0x1f)) + 63));
                v >>= 5;
            }
            sb.Append((char)(v + 63));
        }

        /// <summary>A blank (white) PNG of the size asked, within 1..4000 pixels a side.</summary>
        public static byte[] BlankPng(int width, int height)
        {
            using (var bmp = new Bitmap(Math.Max(1, Math.Min(width, 4000)), Math.Max(1, Math.Min(height, 4000))))
            using (var g = Graphics.FromImage(bmp))
            using (var ms = new MemoryStream())
            {
                g.Clear(Color.White);
                bmp.Save(ms, ImageFormat.Png);
                return ms.ToArray();
            }
        }
    }
}

// Stand-in for the geographic data a Maptitude installation holds: the shared list of places in
// stubs/places.csv (copied beside this assembly) and great-circle distances between points.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace JaldeLio
{
    internal class Place
    {
        public string Zip, City, State, County, Street;
        public double Latitude, Longitude;
    }

    internal static class Places
    {
        private const double EarthRadiusMiles = 3958.8;
        private static readonly Lazy<List<Place>> all = new Lazy<List<Place>>(() =>
            File.ReadAllLines(Path.Combine(Folder, "places.csv")).Skip(1)
                .Where(line => line.Trim().Length > 0)
                .Select(line => line.Split(','))
                .Select(f => new Place
                {
                    Zip = f[0], City = f[1], State = f[2], County = f[3], Street = f[4],
                    Latitude = double.Parse(f[5], CultureInfo.InvariantCulture),
                    Longitude = double.Parse(f[6], CultureInfo.InvariantCulture)
                }).ToList());

        /// <summary>The folder of this assembly (not of a shadow copy).</summary>
        public static string Folder => Path.GetDirectoryName(new Uri(typeof(Places).Assembly.CodeBase).LocalPath);

        public static List<Place> All => all.Value;

        public static double Miles(double lat1, double lon1, double lat2, double lon2)
        {
            double rad = Math.PI / 180, dLat = (lat2 - lat1) * rad, dLon = (lon2 - lon1) * rad;
            double h = Math.Pow(Math.Sin(dLat / 2), 2) + Math.Cos(lat1 * rad) * Math.Cos(lat2 * rad) * Math.Pow(Math.Sin(dLon / 2), 2);
            return 2 * EarthRadiusMiles * Math.Asin(Math.Min(1, Math.Sqrt(h)));
        }

        public static double Miles(GisdkCoord a, GisdkCoord b) => Miles(a.Latitude, a.Longitude, b.Latitude, b.Longitude);

        /// <summary>The place nearest the point, or null when none lies within maxMiles.</summary>
        public static Place Nearest(GisdkCoord point, double maxMiles)
        {
            return All.Select(p => new { p, d = Miles(point.Latitude, point.Longitude, p.Latitude, p.Longitude) })
                .Where(x => x.d <= maxMiles).OrderBy(x => x.d).Select(x => x.p).FirstOrDefault();
        }

        public static GisdkCoord CoordOf(Place p) => GisdkCoord.FromDegrees(p.Latitude, p.Longitude);

        /// <summary>Lower case, commas as spaces, runs of spaces as one.</summary>
        public static string Normalize(string text)
        {
            return string.Join(" ", (text ?? "").ToLowerInvariant().Replace(',', ' ').Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries));
        }
    }
}

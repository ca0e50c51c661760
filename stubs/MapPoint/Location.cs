// Stand-in for MapPoint's locations and find results, over the shared list of places in
// stubs/places.csv (copied beside this assembly). A ZIP finds the ZIP area, "City, ST" the city
// and a listed street with its city or ZIP the address. ResultsQuality: 1 one match, 2 the street
// is not listed but its ZIP or city is (that area is given), 3 several matches, 4 none.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace MapPoint
{
    /// <summary>
    /// The kind of thing a location is. The list of places holds no census areas, so no MSACode,
    /// CensusTract or CensusBlock feature is ever found.
    /// </summary>
    public enum FeatureType
    {
        Point,
        Address,
        PostalCode,
        City,
        MSACode,
        CensusTract,
        CensusBlock
    }

    public class Location
    {
        private readonly Map map;

        internal Location(Map map, double latitude, double longitude, string name, FeatureType type, StreetAddress address = null)
        {
            this.map = map;
            Latitude = latitude;
            Longitude = longitude;
            Name = name;
            Type = type;
            StreetAddress = address;
        }

        public string Name { get; }
        public FeatureType Type { get; }
        public double Latitude { get; }
        public double Longitude { get; }

        /// <summary>Null unless the location is a street address.</summary>
        public StreetAddress StreetAddress { get; }

        /// <summary>Centres the map on the location.</summary>
        public void GoTo()
        {
            map.CenterLatitude = Latitude;
            map.CenterLongitude = Longitude;
        }
    }

    /// <summary>A thing found at a point of the map (ObjectsFromPoint).</summary>
    public class Feature
    {
        internal Feature(Location location) => Location = location;

        public Location Location { get; }
        public string Name => Location.Name;
        public FeatureType Type => Location.Type;
    }

    public class StreetAddress
    {
        internal StreetAddress(string street, string city, string region, string postalCode)
        {
            Street = street;
            City = city;
            Region = region;
            PostalCode = postalCode;
        }

        public string Street { get; }
        public string City { get; }
        public string Region { get; }
        public string PostalCode { get; }
        public string Value => $"{Street}, {City}, {Region} {PostalCode}";
    }

    public class FindResults : IEnumerable
    {
        private readonly List<object> items;

        internal FindResults(IEnumerable<object> found, int quality = 0)
        {
            items = found.ToList();
            ResultsQuality = quality != 0 ? quality : items.Count == 0 ? 4 : items.Count == 1 ? 1 : 3;
        }

        public int ResultsQuality { get; }
        public int Count => items.Count;

        /// <summary>1-based: a Location (FindResults) or a Feature (ObjectsFromPoint).</summary>
        public object this[int index] => items[index - 1];

        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    internal class Place
    {
        public string Zip, City, State, County, Street;
        public double Latitude, Longitude;
    }

    internal static class Places
    {
        private const double EarthRadiusMiles = 3958.8;
        private static readonly Lazy<List<Place>> all = new Lazy<List<Place>>(() =>
            File.ReadAllLines(Path.Combine(Path.GetDirectoryName(new Uri(typeof(Places).Assembly.CodeBase).LocalPath), "places.csv"))
                .Skip(1).Where(line => line.Trim().Length > 0).Select(line => line.Split(','))
                .Select(f => new Place
                {
                    Zip = f[0], City = f[1], State = f[2], County = f[3], Street = f[4],
                    Latitude = double.Parse(f[5], CultureInfo.InvariantCulture),
                    Longitude = double.Parse(f[6], CultureInfo.InvariantCulture)
                }).ToList());

        public class Query
        {
            public string Street, City, State, Zip;
        }

        public static double Miles(Location a, Location b)
        {
            double rad = Math.PI / 180, dLat = (b.Latitude - a.Latitude) * rad, dLon = (b.Longitude - a.Longitude) * rad;
            double h = Math.Pow(Math.Sin(dLat / 2), 2) + Math.Cos(a.Latitude * rad) * Math.Cos(b.Latitude * rad) * Math.Pow(Math.Sin(dLon / 2), 2);
            return 2 * EarthRadiusMiles * Math.Asin(Math.Min(1, Math.Sqrt(h)));
        }

        public static Place Nearest(double lat, double lon)
        {
            var point = new Location(null, lat, lon, "", FeatureType.Point);
            return all.Value.OrderBy(p => Miles(point, new Location(null, p.Latitude, p.Longitude, "", FeatureType.Point))).FirstOrDefault();
        }

        public static Location AddressOf(Map map, Place p)
        {
            var address = new StreetAddress(p.Street, p.City, p.State, p.Zip);
            return new Location(map, p.Latitude, p.Longitude, address.Value, FeatureType.Address, address);
        }

        /// <summary>
        /// Splits "street, city, ST zip" into its parts. The last part may end with a state and a
        /// ZIP; of the parts before, the first is the street and the last the city, and a single
        /// part is a city when one of that name is listed, else a street.
        /// </summary>
        public static Query Parse(string text)
        {
            var q = new Query();
            var parts = text.Split(',').Select(p => p.Trim()).Where(p => p.Length > 0).ToList();
            if (parts.Count > 0)
            {
                var words = parts[parts.Count - 1].Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).ToList();
                if (words.Count > 0 && IsZip(words[words.Count - 1]))
                {
                    q.Zip = words[words.Count - 1].Substring(0, 5);
                    words.RemoveAt(words.Count - 1);
                }
                if (words.Count > 0 && words[words.Count - 1].Length == 2 && all.Value.Any(p => Same(p.State, words[words.Count - 1])))
                {
                    q.State = words[words.Count - 1];
                    words.RemoveAt(words.Count - 1);
                }
                parts.RemoveAt(parts.Count - 1);
                if (words.Count > 0)
                    parts.Add(string.Join(" ", words));
            }
            if (parts.Count >= 2)
            {
                q.Street = parts[0];
                q.City = parts[parts.Count - 1];
            }
            else if (parts.Count == 1)
            {
                if (all.Value.Any(p => Same(p.City, parts[0])))
                    q.City = parts[0];
                else
                    q.Street = parts[0];
            }
            return q;
        }

        public static FindResults Find(Map map, Query q)
        {
            var found = new List<Location>();
            if (q.Street == null && q.City == null && q.Zip == null)
                return new FindResults(found);
            var candidates = all.Value.Where(p => (q.Zip == null || p.Zip == q.Zip) && (q.State == null || Same(p.State, q.State))
                && (q.City == null || Same(p.City, q.City))).ToList();
            if (q.Street != null)
            {
                var streets = candidates.Where(p => Same(p.Street, q.Street)).ToList();
                if (streets.Count > 0)
                    return new FindResults(streets.Select(p => AddressOf(map, p)).ToList());
            }
            if (q.Zip != null)
                found = candidates.GroupBy(p => p.Zip).Select(g => Area(map, g, $"{g.First().City}, {g.First().State} {g.Key}", FeatureType.PostalCode)).ToList();
            else if (q.City != null)
                found = candidates.GroupBy(p => p.City + ", " + p.State).Select(g => Area(map, g, g.Key, FeatureType.City)).ToList();
            return new FindResults(found, q.Street != null && found.Count == 1 ? 2 : 0);
        }

        private static Location Area(Map map, IEnumerable<Place> places, string name, FeatureType type) =>
            new Location(map, places.Average(p => p.Latitude), places.Average(p => p.Longitude), name, type);

        private static bool IsZip(string s) => s.Length >= 5 && s.Take(5).All(char.IsDigit) && (s.Length == 5 || s[5] == '-');

        private static bool Same(string a, string b) =>
            string.Equals(string.Join(" ", a.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)),
                string.Join(" ", b.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)), StringComparison.OrdinalIgnoreCase);
    }
}

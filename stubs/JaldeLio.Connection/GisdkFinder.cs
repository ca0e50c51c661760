// Stand-in for the GISDK "Data.Finder" object of the Maptitude mapping program: finds addresses,
// postal codes and cities in the list of places.
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace JaldeLio
{
    public class GisdkFinder
    {
        private readonly GisdkApplication app;
        private string regionFile;

        internal GisdkFinder(GisdkApplication app)
        {
            this.app = app;
        }

        /// <summary>An empty name keeps the region of the geocoding preferences.</summary>
        public void SetRegion(string regionFile)
        {
            this.regionFile = regionFile;
        }

        public string GetRegionName()
        {
            string file = string.IsNullOrEmpty(regionFile) ? app.RegionFile : regionFile;
            return Path.GetFileNameWithoutExtension(file.Replace('\\', '/'));
        }

        /// <summary>
        /// ADDRESS: options "address" (the street line), "city" (city and/or state) and "postal_code".
        /// Found: [Coord, Address, CountryCode, Score]; not found: [Error].
        /// </summary>
        public object Find(string kind, object options)
        {
            if (kind != "ADDRESS") throw new System.ArgumentException("Find " + kind + " takes a value");
            var o = OptionsArray.From(options);
            string street = Places.Normalize(o["address"] as string), city = Places.Normalize(o["city"] as string);
            string zip = ((o["postal_code"] as string) ?? "").Trim();
            var found = Places.All.Where(p => street.Length > 0 && Places.Normalize(p.Street) == street
                && (city.Length == 0 || new[] { p.City + " " + p.State, p.City, p.State }.Any(c => Places.Normalize(c) == city))
                && (zip.Length == 0 || zip.StartsWith(p.Zip))).ToList();
            if (found.Count == 0)
                return Error("Address not found");
            var place = found[0];
            return new object[]
            {
                Pair("Coord", Places.CoordOf(place)),
                Pair("Address", $"{place.Street}, {place.City}, {place.State} {place.Zip}"),
                Pair("CountryCode", "US"),
                Pair("Score", 1.0 / found.Count)
            };
        }

        /// <summary>
        /// POSTAL_CODE (a ZIP or ZIP+4) or CITY ("city" or "city, state").
        /// Found: [Error "", Score (1 when one area matches), Coord, Scopes, LabelPoints]; not found: [Error].
        /// </summary>
        public object Find(string kind, string value, object options)
        {
            var areas = new List<List<Place>>();
            if (kind == "POSTAL_CODE")
            {
                string zip = (value ?? "").Trim();
                zip = zip.Length > 5 ? zip.Substring(0, 5) : zip;
                areas = Places.All.Where(p => p.Zip == zip).GroupBy(p => p.Zip).Select(g => g.ToList()).ToList();
            }
            else if (kind == "CITY")
            {
                string[] parts = (value ?? "").Split(',');
                string city = Places.Normalize(parts[0]), state = parts.Length > 1 ? Places.Normalize(parts[1]) : "";
                areas = Places.All.Where(p => city.Length > 0 && Places.Normalize(p.City) == city && (state.Length == 0 || Places.Normalize(p.State) == state))
                    .GroupBy(p => p.City + "|" + p.State).Select(g => g.ToList()).ToList();
            }
            else throw new System.ArgumentException("No find kind " + kind);

            if (areas.Count == 0)
                return Error(kind == "CITY" ? "City not found" : "Postal code not found");
            // An area's center is its first listed place, so that a street lies there.
            var scopes = areas.Select(a => GisdkScope.Around(a.Select(Places.CoordOf))).ToList();
            for (int i = 0; i < areas.Count; i++)
                scopes[i].Center = Places.CoordOf(areas[i][0]);
            return new object[]
            {
                Pair("Error", ""),
                Pair("Score", 1.0 / areas.Count),
                Pair("Coord", scopes[0].Center),
                Pair("Scopes", scopes.Cast<object>().ToArray()),
                Pair("LabelPoints", scopes.Select(s => (object)s.Center).ToArray())
            };
        }

        internal static object[] Pair(string name, object value) => new object[] { name, value };

        private static object[] Error(string message) => new object[] { Pair("Error", message) };
    }
}

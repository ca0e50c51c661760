// Stand-in for the compound values of Maptitude's GISDK scripting language that the client reads:
// a coordinate (integer millionths of a degree), a scope (center, width and height in miles) and a
// route result.
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;

namespace JaldeLio
{
    public class GisdkCoord : DynamicObject
    {
        public GisdkCoord(int lon, int lat)
        {
            Lon = lon;
            Lat = lat;
        }

        public int Lon { get; }
        public int Lat { get; }

        internal double Latitude => Lat / 1000000d;
        internal double Longitude => Lon / 1000000d;

        internal static GisdkCoord FromDegrees(double latitude, double longitude)
        {
            return new GisdkCoord((int)Math.Round(longitude * 1000000), (int)Math.Round(latitude * 1000000));
        }

        // GISDK member names are not case-sensitive, so coord.lon reads Lon.
        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            result = string.Equals(binder.Name, "Lat", StringComparison.OrdinalIgnoreCase) ? (object)Lat
                : string.Equals(binder.Name, "Lon", StringComparison.OrdinalIgnoreCase) ? (object)Lon : null;
            return result != null;
        }
    }

    public class GisdkScope
    {
        public GisdkCoord Center { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }

        /// <summary>The smallest scope holding every point.</summary>
        internal static GisdkScope Around(IEnumerable<GisdkCoord> points)
        {
            var list = points.ToList();
            double north = list.Max(c => c.Latitude), south = list.Min(c => c.Latitude);
            double east = list.Max(c => c.Longitude), west = list.Min(c => c.Longitude);
            double midLat = (north + south) / 2, midLon = (east + west) / 2;
            return new GisdkScope
            {
                Center = GisdkCoord.FromDegrees(midLat, midLon),
                Width = Places.Miles(midLat, west, midLat, east),
                Height = Places.Miles(south, midLon, north, midLon)
            };
        }
    }

    public class GisdkRoute
    {
        public object[] Coords { get; set; }
        public object[] Links { get; set; }
        /// <summary>Each stop: [["Coordinate", coord], ["Input Order", 1-based position in the input]].</summary>
        public object[] Stops { get; set; }
        /// <summary>Minutes.</summary>
        public double Time { get; set; }
        /// <summary>Miles.</summary>
        public double Distance { get; set; }
        /// <summary>The minimized quantity: Time, or Distance when minimizing DISTANCE.</summary>
        public double Value { get; set; }
        /// <summary>[["Distance", miles], ["Time", minutes], ["Fuel", fuel units], ["Cost", cost]].</summary>
        public object[] BaseData { get; set; }
    }
}

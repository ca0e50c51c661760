// Stand-in for the MapPoint desktop program that the add-in drives through late-bound COM
// (CreateObject("MapPoint.Application"), ".NA", ".EU"). Visual Basic's CreateObject under Mono
// finds these classes by their ProgId in the assemblies beside the calling one. Places come from
// stubs/places.csv; map pictures are blank bitmaps put on the clipboard.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace MapPoint
{
    [ProgId("MapPoint.Application")]
    public class Application
    {
        public Application() : this("MapPoint") { }

        protected Application(string caption)
        {
            Caption = caption;
            ActiveMap = new Map(this);
        }

        public string Caption { get; }
        public bool Visible { get; set; }

        /// <summary>0 gives distances in miles, 1 in kilometres.</summary>
        public int Units { get; set; }

        public Map ActiveMap { get; private set; }

        public Map NewMap() => ActiveMap = new Map(this);

        /// <summary>There is no separate program to end.</summary>
        public void Quit() { }

        internal double MilesToUnits => Units == 1 ? 1.609344 : 1;
    }

    [ProgId("MapPoint.Application.NA")]
    public class ApplicationNA : Application
    {
        public ApplicationNA() : base("MapPoint North America") { }
    }

    [ProgId("MapPoint.Application.EU")]
    public class ApplicationEU : Application
    {
        public ApplicationEU() : base("MapPoint Europe") { }
    }

    /// <summary>
    /// A map view: a centre, an altitude (the miles seen from top to bottom) and a size in pixels,
    /// which LocationToX/Y and ObjectsFromPoint convert between.
    /// </summary>
    public class Map
    {
        private const double MilesPerDegree = 69.09;
        private readonly Application app;
        private readonly List<Pushpin> pushpins = new List<Pushpin>();
        internal double CenterLatitude = 39.8, CenterLongitude = -98.6;

        internal Map(Application app)
        {
            this.app = app;
            ActiveRoute = new Route(this);
        }

        public Route ActiveRoute { get; }
        public bool Saved { get; set; } = true;
        public int MapStyle { get; set; }
        public double Altitude { get; set; } = 50;
        public int Width { get; set; } = 640;
        public int Height { get; set; } = 480;

        internal double MilesToUnits => app.MilesToUnits;

        /// <summary>Finds a ZIP, "City, ST", or "street, city, ST zip" in the list of places.</summary>
        public FindResults FindResults(string text) => Places.Find(this, Places.Parse(text ?? ""));

        /// <summary>Country 244 (United States) or none: the list holds only US places.</summary>
        public FindResults FindAddressResults(string street = "", string city = "", string otherCity = "",
            string region = "", string postalCode = "", object country = null)
        {
            if (country != null && Convert.ToInt32(country) != 244)
                return new FindResults(new Location[0]);
            string zip = Blank(postalCode);
            var query = new Places.Query
            {
                Street = Blank(street), City = Blank(city), State = Blank(region),
                Zip = zip != null && zip.Length > 5 ? zip.Substring(0, 5) : zip
            };
            return Places.Find(this, query);
        }

        public Location GetLocation(double latitude, double longitude, double altitude = 0) =>
            new Location(this, latitude, longitude, FormattableString.Invariant($"{latitude}, {longitude}"), FeatureType.Point);

        /// <summary>The great-circle distance in the program's units.</summary>
        public double Distance(Location from, Location to) => Places.Miles(from, to) * MilesToUnits;

        public int LocationToX(Location loc) =>
            (int)Math.Round(Width / 2.0 + (loc.Longitude - CenterLongitude) * Math.Cos(CenterLatitude * Math.PI / 180) * MilesPerDegree * Height / Altitude);

        public int LocationToY(Location loc) =>
            (int)Math.Round(Height / 2.0 - (loc.Latitude - CenterLatitude) * MilesPerDegree * Height / Altitude);

        /// <summary>What lies at a point of the view: the place nearest to it, as an address.</summary>
        public FindResults ObjectsFromPoint(int x, int y)
        {
            double lat = CenterLatitude - (y - Height / 2.0) * Altitude / (MilesPerDegree * Height);
            double lon = CenterLongitude + (x - Width / 2.0) * Altitude / (MilesPerDegree * Height * Math.Cos(CenterLatitude * Math.PI / 180));
            var nearest = Places.Nearest(lat, lon);
            return new FindResults(nearest == null ? new Feature[0] : new[] { new Feature(Places.AddressOf(this, nearest)) });
        }

        public Pushpin AddPushpin(Location atLocation, string name = "")
        {
            var pin = new Pushpin(pushpins, atLocation, name);
            pushpins.Add(pin);
            Saved = false;
            return pin;
        }

        /// <summary>Puts a blank picture of the map's size on the clipboard.</summary>
        public void CopyMap()
        {
            var picture = new Bitmap(Width, Height);
            using (var g = Graphics.FromImage(picture))
                g.Clear(Color.White);
            Clipboard.SetDataObject(new DataObject(picture), true);
        }

        private static string Blank(string s) => string.IsNullOrWhiteSpace(s) ? null : s.Trim();
    }

    public class Pushpin
    {
        private readonly List<Pushpin> owner;

        internal Pushpin(List<Pushpin> owner, Location location, string name)
        {
            this.owner = owner;
            Location = location;
            Name = name;
        }

        public string Name { get; set; }
        public Location Location { get; }
        public int BalloonState { get; set; }

        public void Delete() => owner.Remove(this);
    }
}

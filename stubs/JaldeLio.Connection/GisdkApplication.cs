// Stand-in for the GISDK object of the Maptitude mapping program (what Connection.Gisdk reaches):
// the macros, coordinates, layers, selection sets and maps the ZalvaRa Maptitude client calls.
// Its layers are built from the list of places; map images are blank PNGs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace JaldeLio
{
    /// <summary>
    /// Serves the mapping program's calls from an in-memory model: the constructor builds three
    /// layers from the place list, and each record groups the places that share the layer's key and
    /// is numbered "1" upward. Selection sets are stored under "layer|set" keys, so CreateSet,
    /// DeleteSet and SelectByCoord act on whichever layer SetLayer chose last, and GetRecordsValues
    /// takes the layer from the part of the view-set name before the bar. Maps exist only as names
    /// recorded by OpenMap, and the scope, redraw and legend calls only check that the name was
    /// opened.
    /// </summary>
    public class GisdkApplication
    {
        // A point lies in the ZIP code or county area of the nearest place, if one is this close.
        private const double AreaRadiusMiles = 25;

        private readonly Dictionary<string, Layer> layers;
        private readonly Dictionary<string, List<string>> sets = new Dictionary<string, List<string>>();
        private readonly HashSet<string> maps = new HashSet<string>();
        private string currentLayer, currentMap;
        private int annotations;

        internal string RegionFile => Path.Combine(Places.Folder, "us.rgn");

        public GisdkApplication()
        {
            layers = new[]
            {
                new Layer("Street", new[] { "NAME" }, p => p.Street + "|" + p.City + "|" + p.State, p => new object[] { p.Street }),
                new Layer("5-Digit ZIP Code", new[] { "Name", "State", "State Abbrev", "Zip" }, p => p.Zip, p => new object[] { p.City, p.State, p.State, p.Zip }),
                new Layer("County", new[] { "Name", "State" }, p => p.County + "|" + p.State, p => new object[] { p.County, p.State })
            }.ToDictionary(l => l.Name);
        }

        public object Macro(string name)
        {
            switch (name)
            {
                case "G30 Tutorial Folder": return Path.Combine(Places.Folder, "Tutorial") + Path.DirectorySeparatorChar;
                case "Get Geocoding Preferences": return new object[] { new object[] { "region_file", RegionFile } };
                case "G30 setup line styles": return new object[] { "solid", "dashed", "dotted" };
            }
            throw new ArgumentException("No macro named " + name);
        }

        public object CreateObject(string className)
        {
            if (className == "Data.Finder") return new GisdkFinder(this);
            if (className == "Routing.Router") return new GisdkRouter();
            throw new ArgumentException("No class named " + className);
        }

        /// <summary>[program folder, program name, program type, build number, version].</summary>
        public object[] GetProgram()
        {
            return new object[] { Places.Folder, "Maptitude", "Stand-in", 1, 1.0 };
        }

        public string OpenMap(string fileName, object options)
        {
            currentMap = Path.GetFileNameWithoutExtension(fileName.Replace('\\', '/'));
            maps.Add(currentMap);
            return currentMap;
        }

        public string GetMap() => currentMap;

        public GisdkCoord Coord(int lon, int lat) => new GisdkCoord(lon, lat);
        public int Lat(GisdkCoord coord) => coord.Lat;
        public int Lon(GisdkCoord coord) => coord.Lon;

        public string SetLayer(string layerName)
        {
            LayerNamed(layerName);
            return currentLayer = layerName;
        }

        /// <summary>The name of the street nearest the point, or null when none lies within searchMiles.</summary>
        public string GetStreetLocation(string field, GisdkCoord coord, double searchMiles)
        {
            return Places.Nearest(coord, searchMiles)?.Street;
        }

        public string CreateSet(string setName)
        {
            sets[currentLayer + "|" + setName] = new List<string>();
            return setName;
        }

        public void DeleteSet(string setName)
        {
            sets.Remove(currentLayer + "|" + setName);
        }

        /// <summary>Puts the area of the current layer that holds the point into the set; returns the count selected.</summary>
        public int SelectByCoord(string setName, string how, GisdkCoord coord, double searchMiles)
        {
            var place = Places.Nearest(coord, AreaRadiusMiles);
            var selected = LayerNamed(currentLayer).Records.Where(r => r.Members.Contains(place)).Select(r => r.Id).ToList();
            sets[currentLayer + "|" + setName] = selected;
            return selected.Count;
        }

        public string GetFirstRecord(string viewSet, object sortOrder)
        {
            return SetNamed(viewSet).FirstOrDefault();
        }

        /// <summary>[field, value] pairs of one record.</summary>
        public object[] GetRecordValues(string layerName, string recordId, IEnumerable fields)
        {
            var layer = LayerNamed(layerName);
            var record = layer.Records.Single(r => r.Id == recordId);
            return fields.Cast<string>().Select(f => (object)new object[] { f, record.Values[layer.FieldIndex(f)] }).ToArray();
        }

        /// <summary>[field names, field specs "layer.field"].</summary>
        public object[] GetFields(string layerName, string fieldType)
        {
            var layer = LayerNamed(layerName);
            return new object[] { layer.Fields.Cast<object>().ToArray(), layer.Fields.Select(f => (object)(layerName + "." + f)).ToArray() };
        }

        /// <summary>Up to count rows of the set from startRecord on, each row the values of the fields in order.</summary>
        public object[] GetRecordsValues(string viewSet, string startRecord, IEnumerable fields, object sortOrder, int count, string orientation, object options)
        {
            if (orientation != "Row") throw new ArgumentException("Only Row orientation is served");
            var layer = LayerNamed(viewSet.Split('|')[0]);
            return SetNamed(viewSet).SkipWhile(id => id != startRecord).Take(count)
                .Select(id => layer.Records.Single(r => r.Id == id))
                .Select(r => (object)fields.Cast<object>().Select(f => r.Values[layer.FieldIndex((string)f)]).ToArray()).ToArray();
        }

        public object ColorRGB(int red, int green, int blue, int alpha = 65535)
        {
            return new object[] { red, green, blue, alpha };
        }

        public int AddAnnotation(string viewName, string type, object options)
        {
            MapNamed(viewName.Substring(viewName.IndexOf('|') + 1));
            return ++annotations;
        }

        public GisdkScope GetArrayScope(object[] points) => GisdkScope.Around(points.Cast<GisdkCoord>());

        public void SetMapScope(string mapName, GisdkScope scope) => MapNamed(mapName);
        public void RedrawMap(string mapName) => MapNamed(mapName);
        public void DestroyLegend(string mapName) => MapNamed(mapName);

        /// <summary>Writes a blank 800x600 PNG.</summary>
        public void SaveMapToImage(string mapName, string fileName, string fileType, object options)
        {
            MapNamed(mapName);
            if (fileType != "PNG") throw new ArgumentException("Only PNG images are served");
            using (var image = new Bitmap(800, 600))
            using (var file = File.Create(fileName))
            {
                using (var g = Graphics.FromImage(image)) g.Clear(Color.White);
                image.Save(file, ImageFormat.Png);
            }
        }

        private Layer LayerNamed(string name)
        {
            if (name == null || !layers.ContainsKey(name)) throw new ArgumentException("No layer named " + name);
            return layers[name];
        }

        private List<string> SetNamed(string viewSet)
        {
            if (!sets.ContainsKey(viewSet)) throw new ArgumentException("No selection set " + viewSet);
            return sets[viewSet];
        }

        private void MapNamed(string name)
        {
            if (name == null || !maps.Contains(name)) throw new ArgumentException("No map named " + name);
        }

        /// <summary>A layer whose records are the places grouped by a key.</summary>
        private class Layer
        {
            public readonly string Name;
            public readonly string[] Fields;
            public readonly List<Record> Records;

            public Layer(string name, string[] fields, Func<Place, string> key, Func<Place, object[]> values)
            {
                Name = name;
                Fields = fields;
                Records = Places.All.GroupBy(key).Select((g, i) => new Record { Id = (i + 1).ToString(), Values = values(g.First()), Members = g.ToList() }).ToList();
            }

            public int FieldIndex(string field)
            {
                int index = Array.IndexOf(Fields, field);
                if (index < 0) throw new ArgumentException("No field " + field + " in " + Name);
                return index;
            }
        }

        private class Record
        {
            public string Id;
            public object[] Values;
            public List<Place> Members;
        }
    }
}

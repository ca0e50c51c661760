/*
 * Wraps a session with a mapping application. The constructor opens a connection, keeps its Gisdk
 * object in dk, creates a finder and a router, and then calls LoadMaptitudePreferences with
 * loadMap true. That method reads the geocoding preferences and derives the data directory, wizard
 * map path and country from the region file. It records the program details, may open the map, and
 * probes a ZIP layer query to set Is2019. Its steps depend on dk being set first, and exceptions
 * are swallowed, so callers must check the flags.
 */
using JaldeLio;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Dynamic;
using System.IO;
using System.Runtime.InteropServices;
using System.Web.UI.WebControls;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude : IDisposable
    {
        #region private members and constructor

        [DllImport("user32.dll")]
        private static extern IntPtr FindWindow(string lpClassName, string lpWindowName);

        /// <summary>
        /// Used in the constructor's retry path to focus each matching process window before a
        /// keystroke is sent.
        /// </summary>
        [DllImport("user32.dll")]
        static extern bool SetForegroundWindow(IntPtr hWnd);

        [DllImport("User32.dll")]
        static extern int SendMessage(IntPtr hWnd, int uMsg, int wParam, string lParam);

        private Connection _conn;
        /// <summary>
        /// Set from _conn.Gisdk; every macro call, object creation and map open in this class goes
        /// through it, so it must be set before LoadMaptitudePreferences runs.
        /// </summary>
        private dynamic dk = null;
        private dynamic finder = null;
        /// <summary>
        /// Filled by LoadMaptitudePreferences; only the "region_file" entry is read here.
        /// </summary>
        private Dictionary<string, object> preferences = null;
        private string regionFile;
        private string dataDirectory;
        private string mapWizardFile;
        private string mapName;
        private string country;
        private string JALRARENDataFolder { get; set; }
        private dynamic router = null;
        /// <summary>
        /// Becomes true only on the last step of LoadMaptitudePreferences, after every earlier step
        /// has succeeded.
        /// </summary>
        private bool PreferencesLoaded { get; set; }
        private bool MapLoaded { get; set; }

        /// <summary>
        /// Scales 0–255 components to the 0–65535 range by multiplying by 257: 255 gives 65535 and
        /// 128 gives 32896. Inputs are not clamped.
        /// </summary>
        internal static object CreateColor(dynamic app, int r, int g, int b, int a = 255)
        {
            return app.ColorRGB((int)(r * 257d), (int)(g * 257d), (int)(b * 257d), (int)(a * 257d));
        }

        private bool _disposed = false;

        public bool HasUSData { get; set; }
        public bool SuccessfullyLoaded { get; set; }
        public bool Is2019 { get; set; }
        public string program_name { get; set; }
        public int build_number { get; set; }
        public double version_number { get; set; }
        /// <summary>
        /// Opens or starts the mapping application; on any exception, presses Enter in each running
        /// "Mapt" window and retries the same setup once without reopening the connection.
        /// SuccessfullyLoaded is false if that retry throws too, or if the preferences did not load.
        /// </summary>
        public Maptitude(string regionFile = "")
        {
            // Resolves to the common application data folder plus
            // "JALRARENTechnologies\ZalvaRa\" with a trailing backslash, so the log path
            // below gets a doubled separator.
            this.JALRARENDataFolder = string.Format("{0}\\{1}\\", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "JALRARENTechnologies\\ZalvaRa");
            ClearLog();
            try
            {
                // If Open returns false, nothing below runs and SuccessfullyLoaded keeps its
                // default false. If this constructor throws, _conn stays null, the retry's
                // _conn.Gisdk throws, and the inner catch runs.
                _conn = new Connection()
                {
                    MappingServer = "Maptitude"
                };
                // this will connect to an existing instance (if there is one) or start Maptitude
                if (_conn.Open(string.Format("{0}\\{1}", this.JALRARENDataFolder, "GISDK.log")))
                {
                    dk = _conn.Gisdk;
                    string tutorialFolder = dk.Macro("G30 Tutorial Folder") as string;
                    finder = dk.CreateObject("Data.Finder");
                    // Uses the constructor parameter, which defaults to an empty string, not the
                    // regionFile field; the field is set later from the preferences.
                    finder.SetRegion(regionFile);
                    router = dk.CreateObject("Routing.Router");
                    LoadMaptitudePreferences(true);
                    SuccessfullyLoaded = PreferencesLoaded;
                }
            }
            catch (System.Exception ex1)
            {


                try
                {
                    // An empty result skips the loop, but the retry below still runs.
                    System.Diagnostics.Process[] localAll = System.Diagnostics.Process.GetProcessesByName("Mapt");


                    foreach (System.Diagnostics.Process proc in localAll)
                    {
   
                        // SendWait types into whatever window is in the foreground, so the focus
                        // call must come first.
                        SetForegroundWindow(proc.MainWindowHandle);
                    System.Windows.Forms.SendKeys.SendWait("{ENTER}");
                    }

                    // Reuses the existing connection without reopening it, and overwrites any
                    // fields set before the first exception.
                    dk = _conn.Gisdk;
                    string tutorialFolder = dk.Macro("G30 Tutorial Folder") as string;
                    finder = dk.CreateObject("Data.Finder");
                    finder.SetRegion(regionFile);
                    router = dk.CreateObject("Routing.Router");
                    LoadMaptitudePreferences(true);
                    SuccessfullyLoaded = PreferencesLoaded;

                }
                catch (System.Exception ex)
                {
                    SuccessfullyLoaded = false;
                }
            }
        }

        #endregion  private members and constructor

        public void LoadMaptitudePreferences( bool loadMap = false)
        {
            try
            {
                // A null dictionary returns early, leaving PreferencesLoaded false and the other
                // fields unchanged.
                preferences = Cast.ToDictionary(dk.Macro("Get Geocoding Preferences"));
                if (preferences == null) return;
                // A missing key throws KeyNotFoundException, which the catch swallows. A
                // non-string value gives null, which skips the block.
                regionFile = preferences["region_file"] as string;
                if (regionFile != null)
                {
                    dataDirectory = Path.GetDirectoryName(regionFile);
                    mapWizardFile = dataDirectory + "\\Map Wizard Maps\\MapWizardUSMap.map";
                    country = Path.GetFileName(regionFile);
                    // Keeps the text before the first dot, so "usa.cdf" becomes "usa". A name
                    // without a dot makes IndexOf return -1, and Substring then throws.
                    country = country.Substring(0, country.IndexOf("."));
                    // The match is case-sensitive, so "USA" does not count.
                    if (country.Contains("us"))
                        HasUSData = true;
                    else
                        HasUSData = false;

                    // The casts below throw if the boxed types differ, and the catch leaves
                    // PreferencesLoaded false.
                    object[] app_value = dk.GetProgram();
                    program_name = app_value[1] as string;  // MapitudeDesktop, MapititudeServer, Workstation,
                    build_number = (int)app_value[3];    // 57310 or 59480
                    version_number = (double)app_value[4];    // 46 || 57 or 4.6, 5.7

                    OptionsArray options = new OptionsArray();
                    options["Auto Project"] = true;

                    options["Force Directory"] = dataDirectory;
                    if (loadMap)
                    {
                        // A null map name leaves MapLoaded at its previous value.
                        mapName = dk.OpenMap(mapWizardFile, options);
                        if (mapName != null)
                            MapLoaded = true;
                    }
                    else
                    {
                        MapLoaded = false;
                    }
                }
                // Runs even when the region file is null, because it sits outside the block above.
                var sampleLocation = GetLocationByCoordinates(40.84, -74.56);
                Is2019 = false;
                // Is2019 is reset first, so each call re-decides it from whether this query
                // returns null.
                var tableResult = GetLayerData("5-Digit ZIP Code", new string[] { "Name", "State", "Zip" }, sampleLocation);
                if (tableResult == null)
                {
                    Is2019 = true;
                }
                PreferencesLoaded = true;
            }
            catch (System.Exception ex)
            {
            }
        }
    }
}

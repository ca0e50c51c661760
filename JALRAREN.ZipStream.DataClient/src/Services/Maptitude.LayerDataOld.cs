using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using JaldeLio;
using System.Windows.Forms;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude: IDisposable
    {
        /// <summary>
        /// The locations in this method are hard coded with the directory and map paths.
        /// If the locations ever change these must be changed.
        /// If there is another spot you can use to get the directory and map paths use that location.
        /// </summary>
        public DataTable GetLayerDataOLD(string layerName, JALRAREN.Data.Entities.ZipStream.Maptitude.Location location)
        {
            // Every failure, including a missing "region_file" key, ends in a null return, so
            // callers cannot tell an error from an empty result.
            try
            {
                // Degrees are scaled by 1,000,000 to the integer units dk.Coord takes, so
                // -97.123456 becomes -97123456. The int cast truncates anything past the sixth
                // decimal.
                int longitudeCoord = (int)(location.Longitude * 1000000), latitudeCoord = (int)(location.Latitude * 1000000);

                dynamic coord = dk.Coord(longitudeCoord, latitudeCoord);
                Dictionary<string, object> geocodingPrefs = Cast.ToDictionary(dk.Macro(@"Get Geocoding Preferences"));
                if (geocodingPrefs == null) { return null; }
                var regionFilePath = geocodingPrefs["region_file"] as string;
                if (regionFilePath != null)
                {
                    /// Get the directory path from the preferences.
                    var directoryPath = Path.GetDirectoryName(regionFilePath);
                    /// This is the path to the map. Built specifically for our shape file. Your setup may differ. 
                    var mapPath = directoryPath + @"\Map Wizard Maps\MapWizardUSMap.map";
                    /// Force the directory to where your files are located.
                    OptionsArray ops = new OptionsArray { ["Force Directory"] = directoryPath };
                    /// Open the map.
                    string mapName = dk.OpenMap(mapPath, ops);
                    /// Error opening map.
                    if (mapName == null) { return null; }
                    /// Sets the displaying layer to our shape file.
                    dk.SetLayer(layerName);
                    // These selection options are built here but are not passed to SelectByCoord.
                    OptionsArray selectOps = new OptionsArray { ["Inclusion"] = "Intersecting", ["Max"] = 50, ["Display"] = false, ["Auto Redraw"] = false };
                    /// Selects the records in the layer that are near the coordinates.
                    int selectedRecords = dk.SelectByCoord("Near Coordinate", "several", coord, 0.5);

                    // Zero means nothing lay within the search distance of the point, and the
                    // method then returns null instead of an empty table.
                    if (selectedRecords > 0)
                    {
                        // The set name joins the layer name and the selection name with "|", so it
                        // must match the name passed to SelectByCoord.
                        string selectionName = layerName + "|Near Coordinate";
                        /// Gets the fields of all the records in the shape file.
                        object[] fields = dk.GetFields(layerName, @"All");
                        // The first element of the GetFields result holds the field names, which
                        // set the column order of each returned row.
                        object[] fieldNames = fields[0] as object[];
                        /// No options needed for the call.
                        object[] options = null;
                        /// Create datatable.
                        var result = CreateDataTableOLD(fields);
                        string firstRecordId = dk.GetFirstRecord(selectionName, null);
                        // Dividing by 1,000,000 turns the stored integer units back into degrees,
                        // so 32500000 becomes 32.5.
                        string macroString = Convert.ToString(selectedRecords) + " " + layerName + " Features Near Coordinate: " + Convert.ToString((double)coord.Lat / 1000000) + "," + Convert.ToString((double)coord.Lon / 1000000);
                        /// Fill data table.
                        foreach (object rec in (System.Collections.IEnumerable)dk.GetRecordsValues(selectionName, firstRecordId, fieldNames, options, selectedRecords, "Row", null))
                        {
                            DataRow dataRow = result.NewRow();
                            // Only array rows are copied, and any other value is skipped without
                            // adding a row.
                            if (rec is object[] && rec != null)
                            {
                                int count = 0;
                                foreach (var a in (object[])rec)
                                {
                                    // Values are written by position, so each row must have
                                    // exactly as many values as the table has columns.
                                    dataRow[count] = a != null ? (object)a.ToString() : DBNull.Value;
                                    count++;
                                }
                                result.Rows.Add(dataRow);
                            }
                        }
                        return result;
                    }
                }
                return null;
            }
            catch (Exception ex)
            {
                return null;
            }
        }
    }
}

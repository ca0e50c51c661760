/*
 * Turns a latitude/longitude pair into a Location record. GetLocationByCoordinatesRev first
 * queries the Street layer near the point and returns null if no street name comes back. With
 * Geocode set, it returns only the street match; otherwise it calls GetLocationByCoordinates and
 * then GetLayerData on the ZIP and County layers to fill in city, state, zip and county.
 * GetLayerData makes a named selection, reads the first selected record into a one-row DataTable,
 * and deletes that selection in its finally block. Both methods return null on any exception.
 */
namespace JALRAREN.ZipStream.DataClient.Services
{
    using JaldeLio;
    using JALRAREN.Common.Helpers;
    using System;
    using System.Data;

    public partial class Maptitude : IDisposable
    {
        #region Public Methods

        public JALRAREN.Data.Entities.ZipStream.Maptitude.Location GetLocationByCoordinatesRev(double latitude, double longitude, bool Geocode)
        {
            try
            {

                // Degrees are scaled to integer millionths, longitude first: 40.123456 becomes
                // 40123456. The cast truncates any further digits.
                dynamic coord = dk.Coord((int)(longitude * 1000000), (int)(latitude * 1000000));
                ////Get the street location first ///////////
                dk.SetLayer("Street");
                string StreetInfo = dk.GetStreetLocation("Street.NAME", coord, 0.002);
                if (StreetInfo != null)
                {
                    // When Geocode is true, the ZIP and county lookups are skipped and only the
                    // street match is returned.
                    if (Geocode)
                    {
                        Data.Entities.ZipStream.Maptitude.Location loc = new Data.Entities.ZipStream.Maptitude.Location();
                        // Dividing by 1000000 turns the scaled value back into degrees, so
                        // 40123456 becomes 40.123456.
                        loc.Latitude = (double)dk.Lat(coord) / 1000000;
                        loc.Longitude = (double)dk.Lon(coord) / 1000000;
                        loc.Confidence = "Street";
                        loc.StreetDetails = StreetInfo;
                        return loc;
                    }
                    /////// Now Get the General Location Info like ZIP,STATE,COUNTY,CITY /////
                    var MyLocation = GetLocationByCoordinates((double)dk.Lat(coord) / 1000000, (double)dk.Lon(coord) / 1000000);
                    var stateColumn = "State";
                    // When Is2019 is set, the state is read from the "State Abbrev" column instead
                    // of "State".
                    if (Is2019) stateColumn = "State Abbrev";
                    var ZipInfo = GetLayerData("5-Digit ZIP Code", new[] { "Name", stateColumn, "Zip" }, MyLocation);
                    var CountyInfo = GetLayerData("County", new[] { "Name" }, MyLocation);
                    Data.Entities.ZipStream.Maptitude.Location loc2 = new Data.Entities.ZipStream.Maptitude.Location();
                    loc2.Latitude = (double)dk.Lat(coord) / 1000000;
                    loc2.Longitude = (double)dk.Lon(coord) / 1000000;
                    loc2.StreetDetails = MyLocation.StreetDetails;


                    loc2.Country = "US";
                    // GetLayerData adds one row at most, so only row 0 is read.
                    loc2.City = ZipInfo.Rows[0]["Name"] as string;
                    loc2.State = ZipInfo.Rows[0][stateColumn] as string;
                    loc2.Zipcode = ZipInfo.Rows[0]["Zip"] as string;
                    loc2.County = CountyInfo.Rows[0]["Name"] as string;
                    loc2.Confidence = "Street";

                    return loc2;
                }
                return null;


            }

            catch (Exception ex)
            {
                return null;
            }
        }

        public DataTable GetLayerData(string layerName, string[] columns, Data.Entities.ZipStream.Maptitude.Location location)
        {
            // A random five-letter lowercase name gives each call its own selection. The same name
            // is used in the layer|selection reference and removed in finally.
            var selectionName = StringHelper.GenerateRandom(5, "qwertyuiopasdfghjklzxcvbnm");

            try
            {
                // Create empty selection with name
                dk.CreateSet(selectionName);
                dynamic coord = dk.Coord((int)(location.Longitude * 1000000), (int)(location.Latitude * 1000000));
                OptionsArray Options = new OptionsArray();
                Options["Inclusion"] = "Intersecting";
                Options["Max"] = 50;
                Options["Display"] = false;
                Options["Auto Redraw"] = false;
                dk.SetLayer(layerName);
                // Only a positive record count goes on to read data.
                int Record = (int)dk.SelectByCoord(selectionName, "several", coord, 0.5);
                if (Record > 0)
                {
                    var dt = this.CreateDataTable(columns);
                    string id = dk.GetFirstRecord($"{layerName}|{selectionName}", null);

                    int i = 0;
                    DataRow row = dt.NewRow();


                    // Each result's second element becomes the value, as a string or DBNull.
                    // Because i advances once per result, values fill the columns by position in
                    // the order of columns.
                    foreach (object[] result in dk.GetRecordValues(layerName, id, columns))
                    {
                        row[i] = result[1] != null ? (object)result[1].ToString() : DBNull.Value;
                        i++;
                    }

                    dt.Rows.Add(row);
                    return dt;
                }
                else
                {
                    // When no record is selected, the caller gets null rather than an empty table.
                    return null;
                }

            }
            catch (Exception err)
            {
                return null;
            }
            finally
            {
                // Delete the selection and clean up memory
                dk.DeleteSet(selectionName);
            }
        }

        #endregion Public Methods
        }
}

/*
 * Resolves a postal code to a Location and turns coordinates into street details, using the
 * class's finder and dk objects along with its country and Is2019 settings.
 * GetLocationByPostalCode looks the code up and takes the first label point. It then either
 * returns that point's coordinates alone or, for US lookups without Geocode, calls
 * GetLocationByCoordinates and reads the ZIP and County layers at that street location.
 * Coordinates pass between calls as integers in millionths of a degree and are divided back into
 * doubles. Both methods return null when a lookup fails or throws.
 */
#region using directives

using JaldeLio;
using JALRAREN.Data.Entities.ZipStream.Maptitude;
using Microsoft.Win32;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

#endregion

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude : IDisposable
    {
        public Location GetLocationByPostalCode(string zipcode, bool Geocode, float Ambiguous)
        {
            try
            {
                OptionsArray opts = new OptionsArray();
                opts["silent"] = true;
                // The search runs with the silent option set, and a null dictionary from the cast
                // ends the lookup with null.
                Dictionary<string, object> results = Cast.ToDictionary(finder.Find("POSTAL_CODE", zipcode, opts));
                if (results != null)
                {
                    // A non-empty Error entry means the search failed, so no location is built.
                    if (results.ContainsKey("Error") && results["Error"].ToString() != "")
                    {
                        return null;
                    }
                    dynamic zipCent2 = results["LabelPoints"];
                    // Only the first label point is used. Its Lat and Lon are integer millionths,
                    // so 40712776 becomes 40.712776.
                    dynamic zCent = zipCent2[0];
                    if (zCent != null)
                    {
                        // A Score other than exactly "1" is refused only when Ambiguous is 0, and
                        // the returned Location carries a message instead of coordinates.
                        if (results["Score"].ToString() != "1" && Ambiguous == 0)
                            return new Location("Location Not Found With High Confidence. Try checking the 'Allow Ambiguous' Data option.");
                        // Outside the US, or when Geocode is set, the coordinates are returned
                        // without any street or layer lookups.
                        if (Geocode || country != "us")
                        {
                            Location zs = new Location();
                            zs.Latitude = (double)zCent.Lat / 1000000;
                            zs.Longitude = (double)zCent.Lon / 1000000;
                            zs.Confidence = "Zip Code, Score:" + results["Score"].ToString();
                            zs.Country = country;
                            return zs;
                        }
                        Location loc = GetLocationByCoordinates((double)zCent.Lat / 1000000, (double)zCent.Lon / 1000000);
                        string stateText = "State";
                        // The state column name differs when Is2019 is set.
                        if (Is2019)
                        {
                            stateText = "State Abbrev";
                        }
                        var dtZip = GetLayerData("5-Digit ZIP Code", new string[] { "Name", stateText, "Zip" }, loc);
                        var dtCounty = GetLayerData("County", new string[] { "Name" }, loc);
                        Location zipst = new Location();
                        zipst.Latitude = (double)zCent.Lat / 1000000;
                        zipst.Longitude = (double)zCent.Lon / 1000000;
                        zipst.StreetDetails = loc.StreetDetails;
                        // Only the first row of each layer table is read.
                        zipst.City = dtZip.Rows[0]["Name"] as string;
                        zipst.State = dtZip.Rows[0][stateText] as string;
                        zipst.Zipcode = dtZip.Rows[0]["Zip"] as string;
                        zipst.County = dtCounty.Rows[0]["Name"] as string;
                        zipst.Confidence = "Zip Code, Score:" + results["Score"].ToString();
                        zipst.Country = "US";
                        return zipst;
                    }
                    else
                    {
                        return null;
                    }
                }
                else { return null; }
            }
            catch (Exception)
            {
                return null;
            }
        }

        public Location GetLocationByCoordinates(double latitude, double longitude)
        {
            try
            {
                // Degrees are scaled to integer millionths and truncated by the cast, so
                // 40.7127769 becomes 40712776.
                dynamic coord = dk.Coord((int)(longitude * 1000000), (int)(latitude * 1000000));
                dk.SetLayer("Street");
                string results = dk.GetStreetLocation("Street.NAME", coord, 0.002);
                if (results != null)
                {
                    Location loc = new Location();
                    // Coordinates are read back from coord, so they keep that truncation.
                    loc.Latitude = (double)coord.Lat / 1000000;
                    loc.Longitude = (double)coord.Lon / 1000000;
                    loc.Confidence = "Street";
                    loc.StreetDetails = results;
                    return loc;
                }
                else
                { return null; }
            }
            catch (Exception)
            {
                // Any exception yields null, matching GetLocationByPostalCode.
                return null;
            }
        }
    }
}

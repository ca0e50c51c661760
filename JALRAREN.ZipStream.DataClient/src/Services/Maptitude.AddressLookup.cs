/*
 * Turns an address, city, state and ZIP into a Location by trying finder searches in turn: street
 * address, then postal code, then city and state. Each later search runs only when the earlier
 * result fails its own success test. Coordinates from the finder are integers scaled by one
 * million and are divided back into degrees. When Geocode is false and the country is "us", the
 * point is reverse-looked-up and the ZIP and county layers fill in city, state, ZIP and county.
 * Any exception becomes a Location built from its message.
 */
using System.Collections.Generic;
using System;
using JALRAREN.Common.Extensions;
using JaldeLio;
using JALRAREN.Data.Entities.ZipStream.Maptitude;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude : IDisposable
    {
        /// <summary>
        /// Geocode true, or a country other than "us", returns only coordinates and basic fields.
        /// Ambiguous equal to 0 rejects postal and city matches whose score is not "1"; any other
        /// value accepts them.
        /// </summary>
        public Location GetLocationByAddress(string address, string city, string state, string zipcode, bool Geocode, float Ambiguous)
        {
            #region try
            try
            {
                var addressInput = false;
                // With only a valid ZIP given on a US map, the whole cascade is skipped in favour
                // of GetLocationByPostalCode. A null argument makes Length throw, and the catch
                // below turns that into a Location.
                if (address.Length == 0 && city.Length == 0 && state.Length == 0 && zipcode.IsValidZip() == true && this.country == "us")
                    return this.GetLocationByPostalCode(zipcode, Geocode, Ambiguous);
                // Marks input where everything was typed into the address field, so the later city
                // search queries that text instead of "city, state".
                if (address.Length > 0 && city.Length == 0 && state.Length == 0 && zipcode.Length == 0)
                    addressInput = true;

                var opts = new OptionsArray();
                opts["silent"] = true;
                opts["address"] = address;
                // City and state are joined with a space, so an empty state leaves a trailing
                // space, e.g. "Boston ".
                opts["city"] = city + " " + state;

                Dictionary<string, object> res = Cast.ToDictionary(finder.Find("ADDRESS", opts));
                string regionName = finder.GetRegionName();
                // No result returned at all
                if (res == null)
                    return new Location("Address Not Found");

                // For the address search, success means no "Error" key at all. Any "Error" key,
                // even an empty one, sends control to the postal code search.
                if (!res.ContainsKey("Error"))
                {
                    if (!MapLoaded)
                        LoadMaptitudePreferences(true);
                    // Lat and Lon are millionths of a degree, e.g. Lat 42360100 / 1000000 =
                    // 42.3601.
                    dynamic coord = res["Coord"];
                    if (coord != null) 
                    {
                        // This branch skips the reverse lookup and layer queries, and takes
                        // country and address straight from the finder result.
                        if (Geocode || this.country != "us")
                        {
                            return new Location
                            {
                                Latitude = (double)coord.Lat / 1000000D,
                                Longitude = (double)coord.Lon / 1000000D,
                                Country = res["CountryCode"] as string,
                                Address = res["Address"] as string,
                                Confidence = "Street Address"
                            };
                        }
                        // The reverse-geocoded loc supplies StreetDetails and is the spatial key
                        // for the layer queries that follow.
                        var loc = this.GetLocationByCoordinates((double)coord.Lat / 1000000D,
                            (double)coord.Lon / 1000000D);

                        // 2019 maps keep the state abbreviation in "State Abbrev", so the column
                        // name is extended before both querying and reading the row.
                        var stateColumn = "State";
                        if (this.Is2019) {
                            stateColumn += " Abbrev";
                        }

                        // Only the first returned row of each layer is read for city, state, ZIP
                        // and county.
                        var zipData = GetLayerData("5-Digit ZIP Code", new[] { "Name", stateColumn, "Zip" }, loc);
                        var county = GetLayerData("County", new[] { "Name" }, loc);

                        return new Location
                        {
                            Latitude = (double)coord.Lat / 1000000D,
                            Longitude = (double)coord.Lon / 1000000D,

                            Country = res["CountryCode"] as string,
                            Address = res["Address"] as string,
                            StreetDetails = loc.StreetDetails,
                            City = zipData.Rows[0]["Name"] as string,
                            State = zipData.Rows[0][stateColumn] as string,
                            Zipcode = zipData.Rows[0]["Zip"] as string,
                            County = county.Rows[0]["Name"] as string,
                            Confidence = "Street Address"
                        };
                    }
                    // A match without coordinates ends here; it does not fall through to the
                    // postal code search.
                    return new Location("Address Not Found");
                }

                opts = new OptionsArray();
                opts["silent"] = true;
                // The ZIP is searched even when it was empty or not checked as valid.
                res = Cast.ToDictionary(finder.Find("POSTAL_CODE", zipcode, opts));

                // No result returned at all
                if (res == null)
                    return new Location("Postal Code Not Found");

                // For this search, success is the reverse of the address test: an "Error" key must
                // exist with empty text. A missing key or a non-empty error falls through to the
                // city search.
                if (res.ContainsKey("Error") && res["Error"].ToString() == "")
                {
                    dynamic scopes = res["Scopes"];
                    if (scopes != null) 
                    {
                        // Score is compared as text, so with Ambiguous 0 a score such as "0.8"
                        // returns this message instead of a location.
                        if (res["Score"].ToString() != "1" && Ambiguous == 0)
                            return new Location("Location Not Found With High Confidence. Try checking the 'Allow Ambiguous' Data option.");
                        
                        if (Geocode || this.country != "us")
                        {
                            // Only the first scope's center is used. Country is the configured
                            // country rather than a value from the result.
                            return new Location
                            {
                                Latitude = (double)scopes[0].Center.Lat / 1000000D,
                                Longitude = (double)scopes[0].Center.Lon / 1000000D,
                                Confidence = "Zip Code, Score:" + res["Score"].ToString(),
                                Country = this.country
                            };
                        }
                        else
                        {
                            // Same enrichment as the address branch, but centred on the postal
                            // code scope instead of a street point.
                            var loc = this.GetLocationByCoordinates((double)scopes[0].Center.Lat / 1000000D,
                                (double)scopes[0].Center.Lon / 1000000D);

                            // On a 2019 map the state abbreviation lives in the "State Abbrev" field,
                            // as in the address branch.
                            var stateColumn = this.Is2019 ? "State Abbrev" : "State";
                            var zipData = GetLayerData("5-Digit ZIP Code", new[] { "Name", stateColumn, "Zip" }, loc);
                            var county = GetLayerData("County", new[] { "Name" }, loc);

                            return new Location
                            {
                                Latitude = (double)scopes[0].Center.Lat / 1000000D,
                                Longitude = (double)scopes[0].Center.Lon / 1000000D,

                                StreetDetails = loc.StreetDetails,
                                Country = this.country,
                                City = zipData.Rows[0]["Name"] as string,
                                State = zipData.Rows[0][stateColumn] as string,
                                Zipcode = zipData.Rows[0]["Zip"] as string,
                                County = county.Rows[0]["Name"] as string,
                                Confidence = "Zip Code, Score:" + res["Score"].ToString()
                            };
                        }
                    }
                    // Reached when the result has no scopes.
                    return new Location("Postal Code Not Found");
                }

                opts = new OptionsArray();
                opts["silent"] = true;
                // Example: city "Austin" and state "TX" are sent as "Austin, TX". With
                // addressInput set, the raw address text is sent instead.
                if (addressInput)
                    res = Cast.ToDictionary(finder.Find("CITY", address, opts));
                else res = Cast.ToDictionary(finder.Find("CITY", $"{city}, {state}", opts));

                // Without a "Scopes" key there is nothing to place, so the cascade ends here.
                if (!res.ContainsKey("Scopes"))
                    return new Location("City & State Not Found");
                
                // Success uses the same empty-"Error" test as the postal code search.
                if (res.ContainsKey("Error") && res["Error"].ToString() == "")
                {
                    dynamic scopes = res["Scopes"];
                    if (scopes != null) 
                    {
                        // The same score gate as the postal code search, using "City-State"
                        // wording in the confidence string.
                        if (res["Score"].ToString() != "1" && Ambiguous == 0)
                            return new Location("Location Not Found With High Confidence. Try checking the 'Allow Ambiguous' Data option.");
                        
                        if (Geocode || this.country != "us")
                        {
                            var loc = new Location
                            {
                                Latitude = (double)scopes[0].Center.Lat / 1000000D,
                                Longitude = (double)scopes[0].Center.Lon / 1000000D,
                                Confidence = "City-State, Score:" + res["Score"].ToString(),
                                Country = this.country
                            };
                            return loc;
                        }
                        else
                        {
                            var loc = this.GetLocationByCoordinates((double)scopes[0].Center.Lat / 1000000D,
                                (double)scopes[0].Center.Lon / 1000000D);

                            var stateColumn = this.Is2019 ? "State Abbrev" : "State";
                            var zipData = GetLayerData("5-Digit ZIP Code", new[] { "Name", stateColumn, "Zip" }, loc);
                            var county = GetLayerData("County", new[] { "Name" }, loc);

                            // This branch is reached only when the country is "us", so the fixed
                            // "US" here matches that case.
                            return new Location
                            {
                                Latitude = (double)scopes[0].Center.Lat / 1000000D,
                                Longitude = (double)scopes[0].Center.Lon / 1000000D,

                                StreetDetails = loc.StreetDetails,
                                Country = "US",
                                City = zipData.Rows[0]["Name"] as string,
                                State = zipData.Rows[0][stateColumn] as string,
                                Zipcode = zipData.Rows[0]["Zip"] as string,
                                County = county.Rows[0]["Name"] as string,
                                Confidence = "City-State, Score:" + res["Score"].ToString()
                            };
                        }
                    }
                    return new Location("City & State Not Found");
                }

                // An "Error" key that is missing or non-empty ends the cascade with the same
                // not-found text as missing scopes.
                return new Location("City & State Not Found");
            }
            catch (Exception e)
            {
                // Failures from the finder, casts or layer lookups are returned through the same
                // single-string constructor as the not-found results, not thrown to the caller.
                return new Location(e.Message);
            }
#endregion
        }
    }
}

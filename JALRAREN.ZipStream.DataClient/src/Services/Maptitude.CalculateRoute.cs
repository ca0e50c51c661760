/*
 * Geocodes a start location, an end location and a list of stops, then asks a router for a path
 * between start and end and wraps the result in a RoutePath. A location is looked up by postal
 * code alone when its address, city and state are empty and its zip passes IsValidZip; otherwise
 * it is looked up by full address. Routing settings are written onto the router before the path
 * call. Exceptions and a null path both come back as a RoutePath carrying only an error message.
 */
using System;
using System.Collections.Generic;
using System.Web;
using JaldeLio;
using JALRAREN.Common.Extensions;
using JALRAREN.Data.Entities.ZipStream.Maptitude;

using Location = JALRAREN.Data.Entities.ZipStream.Maptitude.Location;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude:IDisposable
    {
        /// <summary>
        /// Failures inside the body are reported through ErrorMessage rather than thrown.
        /// ErrorMessage is set to an empty string only when a path is returned.
        /// </summary>
        public RoutePath CalculateRoute(Location firstAddress, Location lastAddress, IList<Location> stops, string minimizeOption = "TIME", bool includeRestStops = false, int timeBetweenRests = 240, int restStopDuration = 15, double fuelPrice = 0.0)
        {
            try
            {
                OptionsArray start = new OptionsArray();
                OptionsArray end = new OptionsArray();
                // One findOptions instance is shared by every lookup below. The address, city and
                // postal_code keys set for one location are still in it when the next Find runs.
                OptionsArray findOptions = new OptionsArray();
                findOptions["silent"] = true;
                // For example, a Location with empty Address, City and State and a zip that passes
                // IsValidZip is found by zip. A Location that has a street address but no city
                // takes the ADDRESS branch instead.
                if (firstAddress.Address.Length == 0 && firstAddress.City.Length == 0 &&
                    firstAddress.State.Length == 0 && firstAddress.Zipcode.IsValidZip())
                {
                    start = new OptionsArray(finder.Find("POSTAL_CODE", firstAddress.Zipcode, findOptions));
                }
                else
                {
                    findOptions["address"] = firstAddress.Address;
                    // City and state are joined with a space into the single city key, so City
                    // "Austin" and State "TX" give "Austin TX".
                    findOptions["city"] = $"{firstAddress.City} {firstAddress.State}";
                    findOptions["postal_code"] = firstAddress.Zipcode;
                    findOptions["silent"] = true;
                    start = new OptionsArray(finder.Find("ADDRESS", findOptions));
                }

                if (lastAddress.Address.Length == 0 && lastAddress.City.Length == 0 &&
                    lastAddress.State.Length == 0 && lastAddress.Zipcode.IsValidZip())
                {
                    end = new OptionsArray(finder.Find("POSTAL_CODE", lastAddress.Zipcode, findOptions));
                }
                else
                {
                    findOptions["address"] = lastAddress.Address;
                    findOptions["city"] = $"{lastAddress.City} {lastAddress.State}";
                    findOptions["postal_code"] = lastAddress.Zipcode;
                    findOptions["silent"] = true;
                    end = new OptionsArray(finder.Find("ADDRESS", findOptions));
                }

                if (start == null || end == null)
                {
                    return new RoutePath {ErrorMessage = "Unable to locate start or last address"};
                }

                // These settings are stored on the router object, so they apply to this
                // CalculatePath call and stay set for later calls on the same instance.
                router.Minimize = minimizeOption;
                router.IncludeRestStops = includeRestStops;
                router.TimeBetweenRests = timeBetweenRests;
                router.RestStopDuration = restStopDuration;
                router.FuelPrice = fuelPrice;
                OptionsArray options = new OptionsArray();

                // The array holds one entry per stop, filled in list order using the same
                // postal-code-or-address rule as the start and end.
                OptionsArray[] waypoints = new OptionsArray[stops.Count];
                var index = 0;
                foreach (var stop in stops)
                {
                    var w = new OptionsArray();
                    if (stop.Address.Length == 0 && stop.City.Length == 0 &&
                        stop.State.Length == 0 && stop.Zipcode.IsValidZip())
                    {
                        w = new OptionsArray(finder.Find("POSTAL_CODE", stop.Zipcode, findOptions));
                    }
                    else
                    {
                        findOptions["address"] = stop.Address;
                        findOptions["city"] = $"{stop.City} {stop.State}";
                        findOptions["postal_code"] = stop.Zipcode;
                        findOptions["silent"] = true;
                        w = new OptionsArray(finder.Find("ADDRESS", findOptions));
                    }
                    waypoints[index] = w;
                    index++;
                }
                // The path is calculated from the "Coord" entries of the start and end lookup
                // results, with an empty options array.
                var path = router.CalculatePath(start["Coord"], end["Coord"], options);
                // A null path is reported using the router's own ErrorMessage.
                if (path == null)
                    return new RoutePath
                    {
                        ErrorMessage = router.ErrorMessage
                    };
                else
                {
                    return new RoutePath
                    {
                        ErrorMessage = string.Empty,
                        Coords = path.Coords,
                        Links = path.Links,
                        Time = path.Time,
                        Distance = path.Distance,
                        Value = path.Value
                    };
                }

            }
            catch (Exception ex)
            {
                // Any exception from a lookup or from routing becomes an error result holding only
                // the exception message. This includes a null location or field, which fails on
                // Length.
                return new RoutePath
                {
                    ErrorMessage = ex.Message
                };
            }
        }

    }
}

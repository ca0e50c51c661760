/*
 * Computes a driving route through an ordered list of stops by configuring the shared router
 * field, calling its Calculate method and mapping the result onto a RoutePath. Inputs with fewer
 * than two stops, or with exactly two identical stops, return before any router call. When saveMap
 * is set, the route is also drawn on the map named by mapName as a polyline with numbered stop
 * labels, then saved as a PNG in the temp folder. Exceptions inside the try block are reported
 * through ErrorMessage rather than thrown.
 */
#region

using System;
using JALRAREN.Data.Entities.ZipStream.Maptitude;
using System.Collections.Generic;
using System.IO;

#endregion

namespace JALRAREN.ZipStream.DataClient.Services
{
    

    public partial class Maptitude : IDisposable
    {

        /// <summary>
        /// The defaults give a time-minimized, non-looping route with no fix options. fixedOption
        /// "nullify" is a sentinel meaning that no fix options are passed. retCost adds a Cost
        /// value taken from the route's BaseData.
        /// </summary>
        public RoutePath GetRoute(IList<Location> stops, string minimizeOption = "TIME", string fixedOption = "nullify", bool loopOption = false
            , string startTime = "", string endTime = "", int timeFlexibility = 0, bool includeStops = false, int restStopDuration = 15, int timeBetweenRests = 4 * 60
            , double fuelPrice = 0.0, string fuelTankUnits = "US Gallons", double CityMPG = 17.0, double HighwayMPG = 23.0, bool useStopTime = false, double defaultStopTime = 15.0
            , bool costCalc = true, double FixedRateCost = 0.20, bool saveMap = false, bool retCost = false)
        {
            // Count is checked first, so stops[1] below is only read when at least two stops
            // exist. With one or zero stops, the result carries an error message and zeroed
            // values.
            if (stops.Count < 2)
            {
                return new RoutePath {ErrorMessage = "At least two route stops are required", Coords = null, Links = null, Stops = null, Time = null, Distance = 0d, Value = 0d, Cost = 0d };
            }
            //Ugly hack to fix "Unable to find a route between the given stops" when the source and destination are equal
            else if (stops[0].Latitude == stops[1].Latitude && stops[0].Longitude == stops[1].Longitude && stops.Count == 2)
            {
                // Only exactly two stops at the same coordinates take this path, giving an empty
                // error, zero distance and no router call. Three or more stops whose first two
                // match still go to the router.
                return new RoutePath { ErrorMessage = string.Empty, Coords = null, Links = null, Stops = null, Time = null, Distance = 0d, Value = 0d, Cost = 0d };
            }
            try
            {
                
                // These settings are written onto the shared router field and stay in place for
                // any later call that uses it.
                router.Minimize = minimizeOption;
				router.IncludeRestStops = includeStops; // order is important here! you need the isclude option to be true so it can set the restStopDuration AND timeBetweenRests
                router.TimeBetweenRests = timeBetweenRests;
                router.RestStopDuration = restStopDuration;
                router.FuelPrice = fuelPrice;
                router.FuelConsumptionHighway = HighwayMPG;
                router.FuelConsumptionCity = CityMPG;
                router.FixedDrivingCost = FixedRateCost;
                router.DistanceBasedCostCalculation = costCalc;
                router.AllowDuplicateStops = true;
                
                JaldeLio.OptionsArray fix = new JaldeLio.OptionsArray();
                // With the sentinel, fix becomes null and Calculate gets no fix options. Any other
                // value is passed as Fix, together with loopOption as Loop.
                if (fixedOption == "nullify")
                {
                    fix = null;
                }
                else
                {
                    fix["Fix"] = fixedOption;
                    fix["Loop"] = loopOption;
                }

                // set up Macro silent option for popups
                JaldeLio.OptionsArray silent = new JaldeLio.OptionsArray();
                silent["silent"] = true;


                Object[] coords = new Object[stops.Count];
                int stopIndex = 0;
                foreach (Location stop in stops)
                {
                    JaldeLio.OptionsArray stopOptions = new JaldeLio.OptionsArray();
                    // Degrees are scaled to integer millionths, longitude first, with truncation
                    // toward zero; for example, longitude 12.5 becomes 12500000 and latitude 40.25
                    // becomes 40250000.
                    stopOptions["Coordinate"] = dk.Coord((int)(stop.Longitude * 1000000), (int)(stop.Latitude * 1000000));
                    // When useStopTime is set, every stop gets the same defaultStopTime; otherwise
                    // no stop duration is sent.
                    if (useStopTime)
                    {
                        stopOptions["StopDuration"] = defaultStopTime;
                    }
                    coords[stopIndex] = stopOptions;
                    stopIndex++;
                }
                System.Diagnostics.Stopwatch watch = new System.Diagnostics.Stopwatch();
                // Two stops without a loop override any fixedOption, so such routes are calculated
                // without fix options.
                if (stops.Count == 2 && !loopOption)
                {
                    fix = null;
                }
                watch.Start();
#pragma warning restore CS0618 // Type or member is obsolete
                // coords holds one options entry per stop, in input order.
                var route = router.Calculate(coords, fix);

                // The same file name is used on each call, so a later save replaces an earlier
                // image. The path is returned even when saveMap is false and nothing was written.
                var mapFilePath = string.Format("{0}\\{1}", System.IO.Path.GetTempPath(), "ZalvaRaRoute.png");
				
                // The distance check runs before anything is drawn, so an over-limit route leaves
                // the map unchanged and returns no route data.
                if (saveMap)
                {
                    // only save maps under 500 miles
                    if (route.Distance > 500)
                        return new RoutePath { ErrorMessage = "Please map routes less than 500 miles.", Coords = null, Links = null, Stops = null, Time = null, Distance = 0d, Value = 0d, Cost = 0d };



                    // Add Route 
                    JaldeLio.OptionsArray lineOptions = new JaldeLio.OptionsArray();
                    lineOptions["Points"] = route.Coords;
                    lineOptions["Line Color"] = dk.ColorRGB(65535, 32768, 0);
                    Object[] style = dk.Macro("G30 setup line styles");
                    lineOptions["Line Style"] = style[1];
                    lineOptions["Line Width"] = 6;

                    dk.AddAnnotation("Map|" + mapName, "Polyline", lineOptions);

                    //SetMap Bounds
                    dynamic scope = dk.GetArrayScope(route.Coords);
                    // The route's extent is widened by 5% in each dimension to leave a margin
                    // around the line; for example, a width of 10 becomes 10.5.
                    scope.Width = scope.Width * 1.05;
                    scope.Height = scope.Height * 1.05;

                    dk.SetMapScope(mapName, scope);



                    //Redraw the map
                    dk.RedrawMap(mapName);
                    // Stop Numbers
                    int stopNumber = 1;
                    // Labels are numbered from 1 in the order of route.Stops and anchored to the
                    // NE of each stop's coordinate.
                    foreach (dynamic routeStop in route.Stops)
                    {
                        JaldeLio.OptionsArray labelOptions = new JaldeLio.OptionsArray();
                        // The lon field is read into the first Coord argument, matching the
                        // longitude-first order used for the input stops above.
                        int lon = (int)(routeStop[0][1].lon);
                        int lat = (int)(routeStop[0][1].lat);
                        Object[] loc = new Object[2];
#pragma warning disable CS0618 // Type or member is obsolete
                        loc[0] = dk.Coord(lon, lat);
#pragma warning restore CS0618 // Type or member is obsolete
                        loc[1] = "NE";
                        labelOptions["Location"] = loc;
                        labelOptions["Font"] = "Arial|Bold|11";
                        labelOptions["Text"] = Convert.ToString(stopNumber);
                        labelOptions["Angle"] = 0;
                        labelOptions["Color"] = dk.ColorRGB(0, 0, 0);
                        int k = dk.AddAnnotation("Map|" + mapName, "Text", labelOptions);
                        stopNumber++;
                    }


                    // save route as a map image file
                    var suffix = "PNG";
                    //remove legend
                    try
                    { dk.DestroyLegend(mapName); }
                    catch (Exception ex)
                    {
                        //in case there wasnt a legend to destroy
                    }


#pragma warning disable CS0618 // Type or member is obsolete
                    // The line, scope, labels and legend removal above are all applied before this
                    // save, so the image reflects them.
                    dk.SaveMapToImage(mapName, mapFilePath, suffix, null);
#pragma warning restore CS0618 // Type or member is obsolete
                }


                watch.Stop();
                // TimeSpan.Seconds is only the seconds component, so 75 seconds elapsed yields 15.
                int elapsedSeconds = watch.Elapsed.Seconds;

                // This null check comes after route has already been used in the saveMap branch,
                // so it only protects the steps that follow.
                if (route == null)
                {
                    // A null route reports the router's own ErrorMessage.
                    return new RoutePath { ErrorMessage = router.ErrorMessage, Coords = null, Links = null, Stops = null, Time = null, Distance = 0d, Value = 0d, Cost = 0d };
                }

                if (retCost)
                {
                    // Cost is taken from BaseData[2][1] only on this path; the plain result below
                    // does not set Cost.
                    return new RoutePath
                    {
                        ErrorMessage = string.Empty,
                        Stops = route.Stops,
                        Time = route.Time,
                        Distance = route.Distance,
                        Value = route.Value,
                        Cost = route.BaseData[2][1],
                        MapFilePath = mapFilePath
                    };
                }

                // Neither success result fills in Coords or Links.
                return new RoutePath
                {
                    ErrorMessage = string.Empty,
                    Stops = route.Stops,
                    Time = route.Time
                    ,
                    Distance = route.Distance,
                    Value = route.Value,
                    MapFilePath = mapFilePath
                };
            }
            catch (Exception ex)
            {
                // Any exception from the router or map calls becomes the error message, with
                // zeroed values.
                return new RoutePath { ErrorMessage = ex.Message, Coords = null, Links = null, Stops = null, Time = null, Distance = 0d, Value = 0d, Cost = 0d };
            }
        }
    }
}

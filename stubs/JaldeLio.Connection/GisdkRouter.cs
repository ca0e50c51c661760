// Stand-in for the GISDK "Routing.Router" object of the Maptitude mapping program: routes are
// great-circle legs driven at a set speed.
using System;
using System.Collections.Generic;
using System.Linq;

namespace JaldeLio
{
    /// <summary>
    /// Calculate turns the stop option arrays into stops numbered by their input position. It
    /// rejects fewer than two stops, a stop without a coordinate, or two neighbouring stops at the
    /// same point. With Fix "First", it tries every order of the other stops and keeps the
    /// shortest, counting the return leg when Loop is set. Route then sums the leg miles, turns
    /// them into minutes at SpeedMph, adds stop durations and whole rest stops, and reports fuel
    /// and cost. A failure returns null and sets ErrorMessage.
    /// </summary>
    public class GisdkRouter
    {
        public const double SpeedMph = 50;

        public string Minimize { get; set; } = "TIME";
        public bool IncludeRestStops { get; set; }
        /// <summary>Minutes of driving between rest stops.</summary>
        public double TimeBetweenRests { get; set; } = 240;
        /// <summary>Minutes.</summary>
        public double RestStopDuration { get; set; } = 15;
        public double FuelPrice { get; set; }
        /// <summary>Miles per fuel unit; legs count as highway driving.</summary>
        public double FuelConsumptionHighway { get; set; } = 23;
        public double FuelConsumptionCity { get; set; } = 17;
        public double FixedDrivingCost { get; set; }
        /// <summary>True: cost is miles times FixedDrivingCost; false: fuel times FuelPrice.</summary>
        public bool DistanceBasedCostCalculation { get; set; }
        public bool AllowDuplicateStops { get; set; }
        /// <summary>Why the last calculation gave no route.</summary>
        public string ErrorMessage { get; private set; }

        public GisdkRoute CalculatePath(object from, object to, object options)
        {
            if (!(from is GisdkCoord start) || !(to is GisdkCoord end))
                return Fail("A start and an end point are required");
            return Route(new List<Stop> { new Stop(start, 0, 1), new Stop(end, 0, 2) });
        }

        /// <summary>
        /// Stops: options arrays with "Coordinate" and optional "StopDuration" (minutes). options: null
        /// keeps the given order; ["Fix" "First", "Loop" bool] finds the shortest order from the first
        /// stop, returning to it when Loop is set.
        /// </summary>
        public GisdkRoute Calculate(object[] stops, object options)
        {
            var given = stops.Select((s, i) => new { o = OptionsArray.From(s), i })
                .Select(x => new Stop(x.o["Coordinate"] as GisdkCoord, Convert.ToDouble(x.o["StopDuration"] ?? 0d), x.i + 1)).ToList();
            if (given.Count < 2 || given.Any(s => s.Coord == null))
                return Fail("At least two stops with coordinates are required");
            if (!AllowDuplicateStops && given.Zip(given.Skip(1), (a, b) => a.Coord.Lat == b.Coord.Lat && a.Coord.Lon == b.Coord.Lon).Any(same => same))
                return Fail("Duplicate stops are not allowed");
            if (options == null)
                return Route(given);

            var o = OptionsArray.From(options);
            if (o["Fix"] as string != "First")
                return Fail("Unsupported Fix option " + o["Fix"]);
            bool loop = o["Loop"] is bool b && b;
            var order = ShortestOrder(given, loop);
            if (loop)
                order.Add(new Stop(given[0].Coord, 0, given.Count + 1));
            return Route(order);
        }

        private List<Stop> ShortestOrder(List<Stop> stops, bool loop)
        {
            List<Stop> best = null;
            double bestMiles = double.MaxValue;
            var path = new List<Stop> { stops[0] };
            void Search(double miles)
            {
                if (miles >= bestMiles) return;
                if (path.Count == stops.Count)
                {
                    double total = miles + (loop ? Places.Miles(path[path.Count - 1].Coord, stops[0].Coord) : 0);
                    if (total < bestMiles) { bestMiles = total; best = new List<Stop>(path); }
                    return;
                }
                foreach (var next in stops.Skip(1).Where(s => !path.Contains(s)).ToList())
                {
                    double leg = Places.Miles(path[path.Count - 1].Coord, next.Coord);
                    path.Add(next);
                    Search(miles + leg);
                    path.RemoveAt(path.Count - 1);
                }
            }
            Search(0);
            return best;
        }

        private GisdkRoute Route(List<Stop> stops)
        {
            double miles = 0, waits = 0;
            for (int i = 1; i < stops.Count; i++)
            {
                miles += Places.Miles(stops[i - 1].Coord, stops[i].Coord);
                waits += stops[i].Duration;
            }
            double driving = miles / SpeedMph * 60;
            double rests = IncludeRestStops && TimeBetweenRests > 0 ? Math.Floor(driving / TimeBetweenRests) * RestStopDuration : 0;
            double time = driving + waits + rests;
            double fuel = FuelConsumptionHighway > 0 ? miles / FuelConsumptionHighway : 0;
            double cost = DistanceBasedCostCalculation ? miles * FixedDrivingCost : fuel * FuelPrice;
            ErrorMessage = "";
            return new GisdkRoute
            {
                Coords = stops.Select(s => (object)s.Coord).ToArray(),
                Links = new object[0],
                Stops = stops.Select(s => (object)new object[] { GisdkFinder.Pair("Coordinate", s.Coord), GisdkFinder.Pair("Input Order", s.Order) }).ToArray(),
                Time = time,
                Distance = miles,
                Value = Minimize == "DISTANCE" ? miles : time,
                BaseData = new object[] { GisdkFinder.Pair("Distance", miles), GisdkFinder.Pair("Time", time), GisdkFinder.Pair("Fuel", fuel), GisdkFinder.Pair("Cost", cost) }
            };
        }

        private GisdkRoute Fail(string message)
        {
            ErrorMessage = message;
            return null;
        }

        private class Stop
        {
            public readonly GisdkCoord Coord;
            public readonly double Duration;
            public readonly int Order;

            public Stop(GisdkCoord coord, double duration, int order)
            {
                Coord = coord;
                Duration = duration;
                Order = order;
            }
        }
    }
}

// Stand-in for MapPoint's route, waypoints, directions and driver profile. A route is the chain
// of great-circle legs between its waypoints, driven at the driver profile's speeds: quickest
// (segment preference 0) at the interstate speed, shortest (1) at the other-highway speed,
// preferred (2) at the road speeds weighted by the preferred-road settings. Driving keeps to the
// driving day (start time to end time plus flexibility), with rest stops, waypoint stop times and
// refuelling when the tank reaches its warning level. Times are fractions of a day.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace MapPoint
{
    public class Route
    {
        private readonly Map map;

        internal Route(Map map)
        {
            this.map = map;
            WayPoints = new Waypoints(map);
        }

        public Waypoints WayPoints { get; }
        public DriverProfile DriverProfile { get; } = new DriverProfile();
        public Directions Directions { get; private set; } = new Directions();
        public double Distance { get; private set; }
        public double DrivingTime { get; private set; }
        public double TripTime { get; private set; }
        public double Cost { get; private set; }

        public void Clear()
        {
            WayPoints.Clear();
            Directions = new Directions();
            Distance = DrivingTime = TripTime = Cost = 0;
        }

        public void Calculate()
        {
            if (WayPoints.Count < 2)
                throw new InvalidOperationException("A route needs at least two waypoints.");
            var p = DriverProfile;
            var dirs = new Directions();
            double start = Hours(p.StartTime, 8), end = Hours(p.EndTime, 18) + p.TimeFlexibility * 24;
            bool dayLimited = end > start && end - start < 24;
            bool rests = p.IncludeRestStops && p.TimeBetweenRests > 0;
            double litresPerMile = LitresPerMile(p.FuelConsumptionUnits, p.FuelConsumptionHighway);
            double capacity = p.FuelTankCapacity * Litres(p.FuelTankUnits), fuel = capacity * p.TankStartLevel;
            bool refuel = p.IncludeRefuelWarnings && capacity > 0 && litresPerMile > 0 && p.TankWarnLevel < 1;
            double clock = start, driving = 0, sinceRest = 0, miles = 0, sinceRefuel = 0;
            int day = 0;
            void Add(string text, double distance) =>
                dirs.Add(new Direction(text, distance * map.MilesToUnits, miles * map.MilesToUnits, DateTime.Today.AddHours(clock)));

            // Directions hold only a departure, one drive entry per leg, the day, rest and refuel
            // breaks and the arrival, each stamped with today's date plus the clock's hours (so
            // hours past 24 roll into later dates), whereas MapPoint lists each turn along the
            // roads.
            Add("Depart " + WayPoints[1].Name, 0);
            for (int i = 1; i < WayPoints.Count; i++)
            {
                Waypoint from = WayPoints[i], to = WayPoints[i + 1];
                double legMiles = Places.Miles(from.Location, to.Location), mph = Speed(from.SegmentPreferences) / map.MilesToUnits;
                if (mph <= 0)
                    throw new InvalidOperationException("The driver profile has no speed for this route type.");
                Add("Drive to " + to.Name, legMiles);
                for (double left = legMiles; left > 1e-9;)
                {
                    double step = left, today = day * 24 + end;
                    if (dayLimited && clock >= today - 1e-9)
                    {
                        day++;
                        clock = day * 24 + start;
                        sinceRest = 0;
                        Add("Day " + (day + 1), 0);
                        continue;
                    }
                    if (dayLimited) step = Math.Min(step, (today - clock) * mph);
                    if (rests) step = Math.Min(step, (p.TimeBetweenRests * 24 - sinceRest) * mph);
                    if (refuel) step = Math.Min(step, Math.Max(0, (fuel - capacity * p.TankWarnLevel) / litresPerMile));
                    clock += step / mph;
                    driving += step / mph;
                    sinceRest += step / mph;
                    miles += step;
                    sinceRefuel += step;
                    left -= step;
                    fuel -= step * litresPerMile;
                    if (refuel && fuel <= capacity * p.TankWarnLevel + 1e-9)
                    {
                        Add($"Refuel (last refuel was {Math.Round(sinceRefuel, 1)} miles ago)", 0);
                        fuel = capacity;
                        sinceRefuel = 0;
                    }
                    if (rests && sinceRest >= p.TimeBetweenRests * 24 - 1e-9 && left > 1e-9 && !(dayLimited && clock >= today - 1e-9))
                    {
                        Add($"Rest for {Math.Round(p.RestStopDuration * 1440)} minutes", 0);
                        clock += p.RestStopDuration * 24;
                        sinceRest = 0;
                    }
                }
                if (i + 1 < WayPoints.Count)
                    clock += to.StopTime * 24;
            }
            Add("Arrive " + WayPoints[WayPoints.Count].Name, 0);

            Directions = dirs;
            Distance = miles * map.MilesToUnits;
            DrivingTime = driving / 24;
            TripTime = (clock - start) / 24;
            Cost = p.DrivingCostUnits == 0 ? p.DrivingCost * Distance : miles * litresPerMile / Litres(p.DrivingCostUnits) * p.DrivingCost;
        }

        private double Speed(int segmentPreference)
        {
            var p = DriverProfile;
            if (segmentPreference == 1)
                return p.Speed[3];
            if (segmentPreference == 2)
            {
                double weights = p.PreferredRoads[1] + p.PreferredRoads[3] + p.PreferredRoads[4];
                if (weights > 0)
                    return (p.PreferredRoads[1] * p.Speed[1] + p.PreferredRoads[3] * p.Speed[3] + p.PreferredRoads[4] * p.Speed[4]) / weights;
            }
            return p.Speed[1];
        }

        /// <summary>A time of day as hours; a number is taken as a fraction of a day.</summary>
        private static double Hours(object time, double fallback)
        {
            if (time is DateTime d) return d.TimeOfDay.TotalHours;
            if (time is double f) return f * 24;
            return DateTime.TryParse(Convert.ToString(time), out var t) ? t.TimeOfDay.TotalHours : fallback;
        }

        /// <summary>Litres in one unit: 1 litre, 2 US gallon, 3 UK gallon.</summary>
        private static double Litres(int units) => units == 2 ? 3.785411784 : units == 3 ? 4.54609 : 1;

        /// <summary>Consumption units: 1 litres per 100 km, 2 litres per 10 km, 3 miles per US gallon, 4 per UK gallon.</summary>
        private static double LitresPerMile(int units, double consumption)
        {
            switch (units)
            {
                case 1: return consumption * 1.609344 / 100;
                case 2: return consumption * 1.609344 / 10;
                case 3: return consumption > 0 ? 3.785411784 / consumption : 0;
                case 4: return consumption > 0 ? 4.54609 / consumption : 0;
                default: return 0;
            }
        }
    }

    public class Waypoints : IEnumerable
    {
        private readonly Map map;
        private readonly List<Waypoint> items = new List<Waypoint>();

        internal Waypoints(Map map) => this.map = map;

        public int Count => items.Count;

        /// <summary>1-based.</summary>
        public Waypoint this[int index] => items[index - 1];

        /// <summary>
        /// Takes only a Location, whereas MapPoint's Waypoints.Add also accepts other objects such
        /// as a Pushpin.
        /// </summary>
        public Waypoint Add(Location location, string name = null)
        {
            var waypoint = new Waypoint(location, name ?? location.Name);
            items.Add(waypoint);
            map.Saved = false;
            return waypoint;
        }

        /// <summary>Reorders the stops between the first and the last for the least distance (2-opt).</summary>
        public void Optimize()
        {
            for (bool better = true; better;)
            {
                better = false;
                for (int i = 1; i < items.Count - 2; i++)
                    for (int k = i + 1; k < items.Count - 1; k++)
                    {
                        double now = Leg(i - 1, i) + Leg(k, k + 1), swapped = Leg(i - 1, k) + Leg(i, k + 1);
                        if (swapped < now - 1e-9)
                        {
                            items.Reverse(i, k - i + 1);
                            better = true;
                        }
                    }
            }
        }

        internal void Clear() => items.Clear();

        private double Leg(int a, int b) => Places.Miles(items[a].Location, items[b].Location);

        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class Waypoint
    {
        internal Waypoint(Location location, string name)
        {
            Location = location;
            Name = name;
        }

        public string Name { get; set; }
        public Location Location { get; }

        /// <summary>For the leg that starts here: 0 quickest, 1 shortest, 2 preferred roads.</summary>
        public int SegmentPreferences { get; set; }

        /// <summary>Time spent at this stop, as a fraction of a day.</summary>
        public double StopTime { get; set; }
    }

    public class Directions : IEnumerable
    {
        private readonly List<Direction> items = new List<Direction>();

        public int Count => items.Count;

        /// <summary>1-based.</summary>
        public Direction this[int index] => items[index - 1];

        internal void Add(Direction direction) => items.Add(direction);

        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class Direction
    {
        internal Direction(string instruction, double distance, double elapsedDistance, DateTime startTime)
        {
            Instruction = instruction;
            Distance = distance;
            ElapsedDistance = elapsedDistance;
            StartTime = startTime;
        }

        public string Instruction { get; }
        public double Distance { get; }
        public double ElapsedDistance { get; }
        public DateTime StartTime { get; }
    }

    /// <summary>
    /// Speed: 1 interstate, 2 limited access, 3 other highway, 4 arterial, 5 streets (per hour, in
    /// the program's units). PreferredRoads: 1 interstate and limited access, 3 other highway,
    /// 4 arterial, 6 toll roads (0 to 1). Times and durations are fractions of a day.
    /// </summary>
    public class DriverProfile
    {
        public Indexed Speed { get; } = new Indexed(0, 65, 60, 50, 35, 20, 0, 0);
        public Indexed PreferredRoads { get; } = new Indexed(0, 0.5, 0, 0.5, 0.5, 0, 0.5, 0);
        public double FuelConsumptionCity { get; set; } = 17;
        public double FuelConsumptionHighway { get; set; } = 27;
        public int FuelConsumptionUnits { get; set; } = 3;
        public int DrivingCostUnits { get; set; }
        public double DrivingCost { get; set; }
        public object StartTime { get; set; } = "8:00 AM";
        public object EndTime { get; set; } = "6:00 PM";
        public double TimeFlexibility { get; set; }
        public bool IncludeRestStops { get; set; }
        public double TimeBetweenRests { get; set; }
        public double RestStopDuration { get; set; }
        public bool IncludeRefuelWarnings { get; set; }
        public int FuelTankUnits { get; set; } = 2;
        public double FuelTankCapacity { get; set; } = 15;
        public double TankStartLevel { get; set; } = 1;
        public double TankWarnLevel { get; set; } = 0.25;
    }

    /// <summary>A numbered setting, read and written as Speed(1) = 65.</summary>
    public class Indexed
    {
        private readonly double[] values;

        internal Indexed(params double[] values) => this.values = values;

        public double this[int index]
        {
            get => values[index];
            set => values[index] = value;
        }
    }
}

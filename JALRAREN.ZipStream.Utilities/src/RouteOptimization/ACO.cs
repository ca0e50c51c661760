/*
 * Builds a short closed tour through the cities with an ant colony; callers use SetCities, then
 * Calculate, then BestRoute and BestRouteDistance. Calculate fills Euclidean distance and
 * pheromone matrices from each city's planar location and runs Iterations cycles. In each cycle
 * every ant extends its tour by one city per step, pheromone evaporates and is reinforced along
 * every tour, and the shortest tour seen so far is kept. When the first and last cities share a
 * key, the duplicate is dropped, ants start at random cities, and BestRoute rotates the ring to
 * begin and end at city 0.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace JALRAREN.ZipStream.Utilities.RouteOptimization
{
    public class ACO
    {
        #region Properties
        /// <summary>
        /// Only honoured for open routes, because Calculate clears it when the input is closed;
        /// when set, a tour qualifies as best only if it ends at the last city.
        /// </summary>
        public bool ForceEndCity { set { forceEndCity = value; } }
        #endregion

        #region Attributes
        /// <summary>
        /// -1 means no tour has been recorded yet, and CalculateBestTour treats it as worse than
        /// any real length.
        /// </summary>
        private double BestTourLength = -1;
        private int NumberOfCities = -1;
        private int NumberOfAnts = 500;
        private int Iterations = 200;
        /// <summary>
        /// ALPHA weights pheromone and BETA weights inverse distance in the move probability; RHO
        /// is the fraction of pheromone removed in each cycle.
        /// </summary>
        private double ALPHA = 1.0;
        private double BETA = 1.0;
        private double RHO = 0.5;

        private List<Ant> Ants;
        private List<City> Cities;
        private List<int> BestTour;
        private double[,] Distances;
        private double[,] Pheromones;
        private System.Random Random;

        private bool SameFirstAndLastCity = false;
        private bool forceEndCity = false;
        #endregion
        #region Methods

        public Stopwatch Diagnostics = new Stopwatch();
        public ACO()
        {
            Ants = new List<Ant>();
            BestTour = new List<int>();
        }
        public void SetALPHA(double alpha)
        {
            ALPHA = alpha;
        }
        public void SetBETA(double beta)
        {
            BETA = beta;
        }
        public void SetRHO(double rho)
        {
            RHO = rho;
        }
        /// <summary>
        /// A null list is ignored and any earlier cities are kept; otherwise a private copy is
        /// stored, which Calculate may shorten.
        /// </summary>
        public void SetCities(IList<City> cities)
        {
            if (cities == null) return;
            Cities = cities.ToList();
        }
        public double BestRouteDistance()
        {
            return BestTourLength;
        }
        public List<City> BestRoute()
        {
            List<City> list = new List<City>();
            if (SameFirstAndLastCity)
            {
                // For a closed route the ring is rotated to start at city 0. Example: BestTour
                // [2,0,1,3] gives idx 1, a = city 2 and b = city 1; if b is no farther from city 0
                // the result is 0,1,3,2,0, otherwise 0,2,3,1,0.
                int idx = BestTour.IndexOf(0);
                list.Add(Cities[BestTour[idx]]);
                City a = null;
                City b = null;
                if (idx == 0)
                    a = Cities[BestTour[Cities.Count - 1]];
                else
                    a = Cities[BestTour[idx - 1]];
                if (Cities.Count > idx + 1)
                    b = Cities[BestTour[idx + 1]];
                else
                    b = Cities[BestTour[0]];

                // Great-circle distances in miles from latitude and longitude, used only to choose
                // the walking direction. The test below is true when Db is at most Da, so a tie
                // walks forward.
                double Da = Distance(a.Latitude, a.Longitude, list[0].Latitude, list[0].Longitude, 'M');
                double Db = Distance(b.Latitude, b.Longitude, list[0].Latitude, list[0].Longitude, 'M');
                if (Db == Math.Max(Math.Min(Da, Db), 0.0))
                {
                    for (int i = idx + 1; i < BestTour.Count; i++)
                        list.Add(Cities[BestTour[i]]);
                    for (int i = 0; i < idx; i++)
                        list.Add(Cities[BestTour[i]]);
                }
                else
                {
                    for (int i = idx - 1; i > -1; i--)
                        list.Add(Cities[BestTour[i]]);
                    for (int i = Cities.Count - 1; i > idx; i--)
                        list.Add(Cities[BestTour[i]]);
                }
                // Appends city 0 again, so a closed result has one more entry than the stored
                // tour.
                list.Add(Cities[BestTour[idx]]);
            }
            else
            {
                for (int i = 0; i < BestTour.Count; i++)
                    list.Add(Cities[BestTour[i]]);
            }
            return list;
        }
        public void Calculate()
        {
            if (Cities.Count == 0)
                throw new ArgumentNullException("No cities have been specified.  Please first call SetCities method");
            if (Cities.Count > 100)
                throw new ArgumentNullException("You can only evaluate 100 cities");

            SameFirstAndLastCity = false;
            // A closed input is detected by equal keys at both ends; after the duplicate is
            // removed each city appears once.
            if (Cities[0].GetKey() == Cities[Cities.Count - 1].GetKey())
            {
                SameFirstAndLastCity = true;
                forceEndCity = false;
                Cities.RemoveAt(Cities.Count - 1);
            }

            Random = new System.Random();
            NumberOfCities = Cities.Count;

            InitAnts();
            InitCities();
            InitPheromones();

            BestTourLength = -1;
            BestTour.Clear();

            Run();
        }

        /// <summary>
        /// Places our ants on random cities
        /// </summary>
        private void InitAnts()
        {
            // New Ant objects are built on every reset instead of being reused, so the TourList
            // that BestTour refers to stays unchanged. TourNumber 1 means the start city already
            // fills slot 0.
            Ants.Clear();
            for (int i = 0; i < NumberOfAnts; i++)
            {
                if (SameFirstAndLastCity)
                    Ants.Add(new Ant(Random.Next(0, NumberOfCities), NumberOfCities));
                else
                    Ants.Add(new Ant(0, NumberOfCities));
                Ants[i].TourList[0] = Ants[i].GetCurrentLocation();
                Ants[i].HaveBeenList[Ants[i].GetCurrentLocation()] = 1;
                Ants[i].TourNumber = 1;
            }
        }
        /// <summary>
        /// Initialize the Pheromone trails
        /// </summary>
        private void InitPheromones()
        {
            // Every entry starts at 1/N, for example 0.25 for four cities, which is also the floor
            // that EvaporatePheromones keeps.
            Pheromones = new double[NumberOfCities, NumberOfCities];
            for (int column = 0; column < NumberOfCities; column++)
            {
                for (int row = 0; row < NumberOfCities; row++)
                {
                    Pheromones[column, row] = 1.0 / NumberOfCities;
                    Pheromones[row, column] = 1.0 / NumberOfCities;
                }
            }
        }
        /// <summary>
        /// Calulate the Euclidean distances between the cities
        /// </summary>
        private void InitCities()
        {
            Distances = new double[NumberOfCities, NumberOfCities];
            for (int column = 0; column < NumberOfCities; column++)
            {
                for (int row = 0; row < NumberOfCities; row++)
                {
                    double XDistance = Math.Pow((Cities[column].GetLocation().X - Cities[row].GetLocation().X), 2);
                    double YDistance = Math.Pow((Cities[column].GetLocation().Y - Cities[row].GetLocation().Y), 2);
                    Distances[column, row] = Math.Sqrt(XDistance + YDistance);
                }
            }
        }
        private void Run()
        {
            Diagnostics.Reset();
            Diagnostics.Start();

            // StopAnts moves every unfinished ant one city and returns true once none is left.
            // With N = 5, calls 1 to 4 move the ants and call 5 triggers the update and a new
            // colony, so each outer pass completes exactly one cycle.
            for (int k = 0; k < Iterations; k++)
            {
                for (int i = 0; i < NumberOfCities; i++)
                {
                    if (StopAnts())
                    {
                        // Evaporation runs before the deposit so this cycle's deposits keep full
                        // weight, and the best tour is read before InitAnts replaces the ants.
                        EvaporatePheromones();
                        UpdatePheromones();
                        CalculateBestTour();

                        InitAnts();
                    }
                }
            }
            Diagnostics.Stop();
        }
        private bool StopAnts()
        {
            int count = 0;
            for (int i = 0; i < NumberOfAnts; i++)
            {
                if (Ants[i].TourNumber < NumberOfCities)
                {
                    GoToNextCity(Ants[i]);
                    count++;
                }
            }
            return (count == 0) ? true : false;
        }
        private void GoToNextCity(Ant currentAnt)
        {
            double denom = 0.0;
            double ratio = 0.0;
            int i = currentAnt.GetCurrentLocation();
            int nextCity = 0;

            // The denominator sums pheromone^ALPHA times (1/distance)^BETA over unvisited cities
            // only, so the ratios of all unvisited cities add up to one.
            for (int tmp = 0; tmp < NumberOfCities; tmp++)
            {
                if (currentAnt.HaveBeenList[tmp] == 0)
                    denom += Math.Pow(Pheromones[i, tmp], ALPHA) * Math.Pow(1.0 / Distances[i, tmp], BETA);
            }

            // Scans the cities cyclically from 0 and accepts each unvisited candidate with
            // probability equal to its ratio, for at most 400 tries.
            int iter = 0;
            while (iter < 400)
            {
                if (currentAnt.HaveBeenList[nextCity] == 0)
                {
                    ratio = (Math.Pow(Pheromones[i, nextCity], ALPHA) * Math.Pow(1.0 / Distances[i, nextCity], BETA)) / denom;
                    if (Random.NextDouble() < ratio)
                    {
                        break;
                    }
                }
                nextCity++;
                if (nextCity >= NumberOfCities)
                    nextCity = 0;
                iter++;
            }

            // If the scan stopped on a visited city, this moves on to the next unvisited one; one
            // always exists because ants move only while TourNumber < NumberOfCities.
            while (currentAnt.HaveBeenList[nextCity] != 0)
                nextCity = (nextCity + 1) % NumberOfCities;

            currentAnt.SetNextLocation(nextCity);
            currentAnt.HaveBeenList[nextCity] = 1;
            currentAnt.TourList[currentAnt.TourNumber] = nextCity;
            currentAnt.TourNumber++;
            // The edge is measured before SetCurrentLocation, so it starts from the old city. When
            // the last slot is filled, the edge back to the start is added as well, which makes
            // every finished distance a closed-loop length.
            currentAnt.UpdateTotalDistance(Distances[currentAnt.GetCurrentLocation(), nextCity]);
            if (currentAnt.TourNumber == NumberOfCities)
                currentAnt.UpdateTotalDistance(Distances[currentAnt.TourList[NumberOfCities - 1], currentAnt.TourList[0]]);
            currentAnt.SetCurrentLocation(nextCity);
        }
        private void EvaporatePheromones()
        {
            for (int i = 0; i < NumberOfCities; i++)
            {
                for (int j = 0; j < NumberOfCities; j++)
                {
                    // With RHO 0.5 and four cities, 0.25 drops to 0.125 and is raised back to
                    // 0.25, so no entry falls below its starting value.
                    Pheromones[i, j] *= (1.0 - RHO);
                    if (Pheromones[i, j] < 1.0 / NumberOfCities)
                        Pheromones[i, j] = 1.0 / NumberOfCities;
                }
            }
        }
        private void UpdatePheromones()
        {
            for (int i = 0; i < NumberOfAnts; i++)
            {
                Ant ant = Ants[i];
                for (int j = 0; j < NumberOfCities; j++)
                {
                    // Each ant adds 100 divided by its tour length to every edge of its closed
                    // tour, including the wrap edge, and the matrix is kept symmetric; a length of
                    // 50 adds 2 per edge.
                    int A = ant.TourList[j];
                    int B = ant.TourList[(j + 1) % NumberOfCities];
                    Pheromones[A, B] += (100.0 / ant.GetDistance());
                    Pheromones[B, A] = Pheromones[A, B];
                }
            }
        }
        private void CalculateBestTour()
        {
            // With forceEndCity, the scan starts from -1, accepts only ants ending at the last
            // index, and updates the global best inside the loop. Otherwise it finds the shortest
            // ant and compares it with the best afterwards. BestTour holds a reference to that
            // ant's TourList.
            double tmpBestTourLength = forceEndCity ? -1 : Ants[0].GetDistance();
            int location = 0;

            for (int i = forceEndCity ? 0 : 1; i < Ants.Count; i++)
            {
                if (Ants[i].GetDistance() < tmpBestTourLength || tmpBestTourLength == -1)
                {
                    if (forceEndCity)
                    {
                        if (Ants[i].TourList[Ants[i].TourList.Count - 1] == Cities.Count - 1)
                        {
                            tmpBestTourLength = Ants[i].GetDistance();
                            location = i;
                            if (tmpBestTourLength < BestTourLength || BestTourLength == -1)
                            {
                                BestTour = Ants[location].TourList;
                                BestTourLength = tmpBestTourLength;
                            }
                        }
                    }
                    else
                    {
                        tmpBestTourLength = Ants[i].GetDistance();
                        location = i;
                    }
                }
            }

            /* Saving just one best route on this run */
            if (!forceEndCity)
                if (tmpBestTourLength < BestTourLength || BestTourLength == -1)
                {
                    BestTour = Ants[location].TourList;
                    BestTourLength = tmpBestTourLength;
                }
        }
        private double Distance(double lat1, double lon1, double lat2, double lon2, char unit)
        {
            // Spherical law of cosines: the angle in degrees times 60 times 1.1515 gives statute
            // miles. 'K' and 'N' convert further, and any other unit, such as 'M', stays in miles.
            double lat1Rad = (Math.PI * lat1) / 180.0;
            double lat2Rad = (Math.PI * lat2) / 180.0;

            double theta = lon1 - lon2;
            double thetaRad = (Math.PI * theta) / 180.0;
            double dist = Math.Sin(lat1Rad) * Math.Sin(lat2Rad) + Math.Cos(lat1Rad) * Math.Cos(lat2Rad) * Math.Cos(thetaRad);
            dist = Math.Acos(dist);
            dist = (dist * 180.0) / Math.PI;
            dist = (dist * 60.0) * 1.1515;
            switch (unit)
            {
                case 'K': //Kilometers
                    dist *= 1.609344;
                    break;
                case 'N': //Nautical Miles 
                    dist *= 0.8684;
                    break;
            }
            return dist;
        }
        private double deg2rad(double deg)
        {
            return (deg * Math.PI / 180.0);
        }
        private double rad2deg(double rad)
        {
            return rad / Math.PI * 180.0;
        }
        #endregion
    }
}

/*
 * Finds the shortest closed tour by trying every ordering of the cities. SetCities builds the
 * identity order, Calculate permutes it recursively in place and keeps a copy of the best one, and
 * BestRoute maps that copy back to City objects. Lengths are planar Euclidean distances between
 * Point2 locations and include the edge from the last city back to the first. Only orders that
 * start at city 0 are scored, and with ForceEndCity set they must also end at the last city.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace JALRAREN.ZipStream.Utilities.RouteOptimization
{
    public class BruteForce
    {
        #region Properties
        public int TotalSeconds { get; set; }
        public bool ForceEndCity { set { forceEndCity = value; } }
        #endregion

        #region Attributes
        private double BestTourLength = -1;
        /// <summary>
        /// Counts every complete permutation reached, across all calls; Calculate does not reset
        /// it.
        /// </summary>
        private int PermuteCounter = -1;

        private int NumberOfCities = 0;

        private List<City> Cities;

        private List<int> Tour;
        private List<int> BestTour;
        private bool forceEndCity = false;

        public Stopwatch Watch = new Stopwatch();
        #endregion
        #region Methods
        public BruteForce()
        {
            Cities = new List<City>();
            Tour = new List<int>();
        }

        /// <summary>
        /// A null list is ignored; otherwise Tour becomes 0..N-1 and BestTour a new empty list.
        /// </summary>
        public void SetCities(IList<City> cities)
        {
            if (cities == null) return;
            Cities = cities.ToList();
            Tour.Clear();
            for (int i = 0; i < Cities.Count; i++)
                Tour.Add(i);
            BestTour = new List<int>();
        }

        public double BestRouteDistance()
        {
            return BestTourLength;
        }

        public List<City> BestRoute()
        {
            List<City> list = new List<City>();
            for (int i = 0; i < BestTour.Count; i++)
                list.Add(Cities[BestTour[i]]);
            return list;
        }

        public void Calculate()
        {
            if (Cities.Count == 0)
                throw new ArgumentNullException("No cities have been specified.  Please first call SetCities method");
            // Throws for an empty list or more than 25 cities. Watch is started without a reset,
            // so Elapsed and TotalSeconds add up across calls, and TotalSeconds is truncated to
            // whole seconds.
            if (Cities.Count > 25)
                throw new ArgumentNullException("You can only evaluate 25 cities");

            NumberOfCities = Cities.Count;

            BestTourLength = -1;

            int total = Fact(NumberOfCities);
            Watch.Start();
            Run(total, Tour, 0, NumberOfCities);
            Watch.Stop();
            TotalSeconds = (int)Watch.Elapsed.TotalSeconds;
        }
        /// <summary>
        /// Recursive factorial, for example Fact(4) = 24.
        /// </summary>
        private int Fact(int N)
        {
            return ((N == 0) ? 1 : (N * Fact(N - 1)));
        }
        private void Run(int total, List<int> tour, int start, int n)
        {
            // Each leaf is one full permutation: n cities give n! leaves, of which (n-1)! start at
            // city 0. For three cities, only [0,1,2] and [0,2,1] qualify, and they have the same
            // closed length.
            if (start == n - 1)
            {
                double currentLength = 0;
                PermuteCounter++;
                if (forceEndCity)
                {
                    if (tour[0] == 0 && tour[n - 1] == Cities.Count - 1)
                    {
                        for (int i = 0; i < tour.Count; i++)
                            currentLength +=
                                Math.Sqrt(Math.Pow(Cities[tour[i]].GetLocation().X - Cities[tour[(i + 1) % NumberOfCities]].GetLocation().X, 2) +
                                         Math.Pow(Cities[tour[i]].GetLocation().Y - Cities[tour[(i + 1) % NumberOfCities]].GetLocation().Y, 2));

                        // The first candidate always wins because BestTourLength starts at -1. The
                        // best tour is copied element by element because the tour list keeps being
                        // permuted in place.
                        if (currentLength < BestTourLength || BestTourLength == -1)
                        {
                            BestTourLength = currentLength;
                            BestTour.Clear();
                            for (int i = 0; i < tour.Count; i++)
                                BestTour.Add(tour[i]);
                        }
                    }

                }
                else
                {
                    if (tour[0] == 0)
                    {
                        for (int i = 0; i < tour.Count; i++)
                            currentLength +=
                                Math.Sqrt(Math.Pow(Cities[tour[i]].GetLocation().X - Cities[tour[(i + 1) % NumberOfCities]].GetLocation().X, 2) +
                                         Math.Pow(Cities[tour[i]].GetLocation().Y - Cities[tour[(i + 1) % NumberOfCities]].GetLocation().Y, 2));

                        if (currentLength < BestTourLength || BestTourLength == -1)
                        {
                            BestTourLength = currentLength;
                            BestTour.Clear();
                            for (int i = 0; i < tour.Count; i++)
                                BestTour.Add(tour[i]);
                        }
                    }
                }
            }
            else
            {
                // Swaps each remaining index into the start position, recurses on the rest, then
                // swaps back, so each branch restores the list and Tour is in identity order again
                // when Calculate returns.
                for (int j = start; j < n; j++)
                {
                    int t = tour[j];
                    tour[j] = tour[start];
                    tour[start] = t;
                    Run(total, tour, start + 1, n);
                    tour[start] = tour[j];
                    tour[j] = t;
                }
            }
        }


        #endregion
    }
}

/*
 * Holds one ant's walk for ACO: its current city index, a visited flag for each city, the tour
 * order and the distance covered. The fields are public because ACO writes TourList, HaveBeenList
 * and TourNumber directly while it moves the ant.
 */
using System.Collections.Generic;

namespace JALRAREN.ZipStream.Utilities.RouteOptimization
{
    public class Ant
    {
        #region Attributes
        private int CurrentLocation;
        private int NextLocation;
        /// <summary>
        /// Number of filled tour slots, which is also the index of the next slot; the tour is
        /// complete when it equals the number of cities.
        /// </summary>
        public int TourNumber;

        public List<int> HaveBeenList;
        public List<int> TourList;
        public double DistanceTraveled;
        #endregion

        #region Methods
        /// <summary>
        /// Leaves both lists empty, so ACO's indexing by city needs the other constructor.
        /// </summary>
        public Ant()
        {
            CurrentLocation = 0;
            NextLocation = 0;
            TourNumber = 0;
            HaveBeenList = new List<int>();
            TourList = new List<int>();
            DistanceTraveled = 0;
        }
        /// <summary>
        /// Sizes both lists to numberOfCities zeros; the caller then records the start city in slot
        /// 0 and sets its visited flag.
        /// </summary>
        public Ant(int startPos, int numberOfCities)
        {
            CurrentLocation = startPos;
            NextLocation = 0;
            TourNumber = 0;
            HaveBeenList = new List<int>();
            TourList = new List<int>();
            DistanceTraveled = 0;
            for (int i = 0; i < numberOfCities; i++)
            {
                HaveBeenList.Add(0);
                TourList.Add(0);
            }
        }
        public void UpdateTotalDistance(double distance)
        {
            DistanceTraveled += distance;
        }
        public void SetCurrentLocation(int location)
        {
            CurrentLocation = location;
        }
        public void SetNextLocation(int next)
        {
            NextLocation = next;
        }
        public int GetCurrentLocation()
        {
            return CurrentLocation;
        }
        public double GetDistance()
        {
            return DistanceTraveled;
        }
        public void ResetDistance()
        {
            DistanceTraveled = 0;
        }
        #endregion
    }
}

/*
 * Pairs a string key with latitude, longitude and a planar Point2. ACO and BruteForce measure
 * distances on the Point2, ACO compares keys to detect a closed route, and ACO.BestRoute uses
 * latitude and longitude.
 */
namespace JALRAREN.ZipStream.Utilities.RouteOptimization
{
    public class City
    {
        #region Attributes
        private string Key;
        private Point2 Location;
        #endregion
        #region Properties
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        #endregion

        #region Methods
        public City()
        {
            Location = new Point2(0, 0);
        }
        public City(string key, double latitude, double longitude, Point2 p)
        {
            Key = key;
            Latitude = latitude;
            Longitude = longitude;
            Location = p;
        }
        /// <summary>
        /// Changes the stored Point2 in place; the constructor keeps the instance it is given, so a
        /// Point2 shared between cities moves for all of them.
        /// </summary>
        public void SetLocation(double x, double y)
        {
            Location.X = x;
            Location.Y = y;
        }
        public string GetKey()
        {
            return Key;
        }
        public Point2 GetLocation()
        {
            return Location;
        }
        #endregion
    }
}

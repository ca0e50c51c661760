/*
 * Plain data holder pairing a string key with latitude and longitude; unlike City it has no planar
 * location and no behaviour beyond its constructors.
 */
namespace JALRAREN.ZipStream.Utilities.RouteOptimization
{
    public class Coordinates
    {
        #region Properties
        public string Key { get; set; }

        public double Latitude { get; set; }
        public double Longitude { get; set; }
        #endregion

        #region Methods
        public Coordinates() { }
        public Coordinates(string key, double latitude, double longitude)
        {
            this.Key = key;
            this.Latitude = latitude;
            this.Longitude = longitude;
        }
        #endregion
    }
}

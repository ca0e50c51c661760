/*
 * Mutable planar point whose X and Y give the Euclidean distances in ACO and BruteForce; the
 * default constructor leaves both at zero.
 */
namespace JALRAREN.ZipStream.Utilities.RouteOptimization
{
    public class Point2
    {
        #region Properties
        public double X { get; set; }
        public double Y { get; set; }
        #endregion

        #region Methods
        public Point2()
        {
        }
        public Point2(double x, double y)
        {
            X = x;
            Y = y;
        }
        #endregion
    }
}

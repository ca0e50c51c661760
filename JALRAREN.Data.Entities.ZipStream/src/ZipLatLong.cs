/*
 * A zip code with its latitude and longitude, all three held as strings; unlike the other types
 * here, it has no serialization attributes.
 */
namespace JALRAREN.Data.Entities.ZipStream
{
    public class ZipLatLong
    {
        public ZipLatLong()
        {

        }

        public ZipLatLong(string zipcode, string latitude, string longitude)
        {
            Zipcode = zipcode;
            Latitude = latitude;
            Longitude = longitude;
        }

        public string Zipcode { get; set; }
        public string Latitude { get; set; }
        public string Longitude { get; set; }
    }
}

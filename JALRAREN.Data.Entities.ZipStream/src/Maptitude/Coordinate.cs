/*
 * A latitude and longitude pair stored as doubles. The parameterless constructor leaves both at
 * 0.0, so an unset coordinate cannot be told apart from the point 0,0.
 */
using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.ZipStream.Maptitude
{
    [Serializable]
    [DataContract]
    public class Coordinate
    {
        public Coordinate()
        {

        }

        public Coordinate(double latitude, double longitude)
        {
            Latitude = latitude;
            Longitude = longitude;
        }

        [DataMember()]
        public double Latitude { get; set; }
        
        [DataMember()]
        public double Longitude { get; set; }
    }
}

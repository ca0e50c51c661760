/*
 * Describes one location result. It can carry an error message, coordinates, a free-text street
 * description, a postal address split into parts, a FoundBy value and a confidence string. Six
 * constructors each fill a different subset of these. Any string a constructor does not set stays
 * null, and any coordinate it does not set stays 0.0.
 */
using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.ZipStream.Maptitude
{
    [Serializable]
    [DataContract()]
    public class Location
    {
        public Location()
        {
            
        }

        /// <summary>
        /// Error-only form: the coordinates stay 0.0, so callers must check ErrorMessage before
        /// relying on Latitude and Longitude.
        /// </summary>
        public Location(string errorMessage)
        {
            this.ErrorMessage = errorMessage;
        }

        public Location(double latitude, double longitude)
        {
            this.Latitude = latitude;
            this.Longitude = longitude;
        }

        public Location(double latitude, double longitude, string streetDetails)
        {
            this.Latitude = latitude;
            this.Longitude = longitude;
            this.StreetDetails = streetDetails;
        }

        /// <summary>
        /// Address-only form: Latitude and Longitude stay 0.0 until something fills them in.
        /// </summary>
        public Location(string address, string city, string state, string zipcode)
        {
            this.Address = address;
            this.City = city;
            this.State = state;
            this.Zipcode = zipcode;
        }

        public Location(double latitude, double longitude, string address, string city, string state, string zipcode)
        {
            this.Latitude = latitude;
            this.Longitude = longitude;
            this.Address = address;
            this.City = city;
            this.State = state;
            this.Zipcode = zipcode;
        }

        [DataMember()]
        public string ErrorMessage {get; set;}
        
        [DataMember()]
        public string FoundBy {get; set;}
        
        [DataMember()]
        public double Latitude { get; set; }
        
        [DataMember()]
        public double Longitude { get; set; }
        
        [DataMember()]
        public string StreetDetails { get; set; }
        
        [DataMember()]
        public string Address { get; set; }
        
        [DataMember()]
        public string City { get; set; }

        [DataMember()]
        public string State { get; set; }
        
        [DataMember()]
        public string Zipcode { get; set; }
        
        [DataMember()]
        public string County { get; set; }
        
        [DataMember()]
        public string Country { get; set; }
        
        /// <summary>
        /// Street is separate from both Address and StreetDetails. No constructor sets it, and none
        /// sets County, Country, FoundBy or Confidence either.
        /// </summary>
        [DataMember()]
        public string Street { get; set; }
        
        [DataMember()]
        public string Confidence { get; set; }
    }
}

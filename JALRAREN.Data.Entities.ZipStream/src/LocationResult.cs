/*
 * Holds one geocoding outcome: a numeric status code and its description, the address that was
 * sent in, match quality fields, the parsed address parts, a formatted address and coordinates.
 * Latitude and Longitude are strings here, unlike the double-typed Coordinate and Location
 * classes, so callers must parse them before doing any arithmetic.
 */
using System;
using System.Runtime.Serialization;

namespace JALRAREN.Data.Entities.ZipStream
{
    [Serializable]
    [DataContract()]
    public class LocationResult
    {
        public LocationResult()
        {

        }

        [DataMember()]
        public int StatusCode { get; set; }
        
        [DataMember()]
        public string StatusDescription { get; set; }

        [DataMember()]
        public string AddressIn { get; set; }

        /// <summary>
        /// Confidence is kept as text, not as a number.
        /// </summary>
        [DataMember()]
        public string Confidence { get; set; }

        [DataMember()]
        public string EntityType { get; set; }

        [DataMember()]
        public string MatchStatus { get; set; }

        [DataMember()]
        public string AddressLine { get; set; }

        [DataMember()]
        public string AdminDistrict { get; set; }

        [DataMember()]
        public string AdminDistrict2 { get; set; }

        [DataMember()]
        public string CountryRegion { get; set; }

        [DataMember()]
        public string FormattedAddress { get; set; }

        [DataMember()]
        public string Locality { get; set; }

        [DataMember()]
        public string PostalCode { get; set; }

        [DataMember()]
        public string Latitude { get; set; }

        [DataMember()]
        public string Longitude { get; set; }

    }
}

/*
 * Holds one verified-address record from the geodata service, with the input address parts beside
 * the normalized output address and its postal, county, FIPS, time zone and district details.
 * Every property is a string mapped through its JsonProperty name, so nothing here parses or
 * checks values.
 */
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.JALRARENGeoData
{
    /// <summary>
    /// One verified address. The JSON names are the field names the Zip4 dialog offers.
    /// </summary>
    public class AddressVerification
    {
        /// <summary>
        /// The JsonProperty strings, not the C# names, set the JSON keys, so a property can be
        /// renamed freely but changing one of these strings breaks matching with the service's
        /// fields.
        /// </summary>
        [JsonProperty("addressIn")]
        public string AddressIn { get; set; }

        [JsonProperty("cityStateZipIn")]
        public string CityStateZipIn { get; set; }

        [JsonProperty("addressOut")]
        public string AddressOut { get; set; }

        [JsonProperty("streetAddressOut")]
        public string StreetAddressOut { get; set; }

        [JsonProperty("cityStateZipOut")]
        public string CityStateZipOut { get; set; }

        [JsonProperty("fullAddressOut")]
        public string FullAddressOut { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }

        [JsonProperty("state")]
        public string State { get; set; }

        [JsonProperty("zipcode")]
        public string Zipcode { get; set; }

        [JsonProperty("zip4")]
        public string Zip4 { get; set; }

        [JsonProperty("addressType")]
        public string AddressType { get; set; }

        [JsonProperty("county")]
        public string County { get; set; }

        /// <summary>
        /// Kept as a string, so a FIPS code sent as text keeps any leading zeros.
        /// </summary>
        [JsonProperty("countyFIPs")]
        public string CountyFIPs { get; set; }

        [JsonProperty("stateFIPs")]
        public string StateFIPs { get; set; }

        [JsonProperty("timeZone")]
        public string TimeZone { get; set; }

        [JsonProperty("dpbc")]
        public string Dpbc { get; set; }

        [JsonProperty("congressionalDistrict")]
        public string CongressionalDistrict { get; set; }

        /// <summary>
        /// Zipcode, Zip4 and this value are separate keys, and nothing here combines them or checks
        /// them against each other.
        /// </summary>
        [JsonProperty("nineDigitZipcode")]
        public string NineDigitZipcode { get; set; }

        /// <summary>
        /// boxTypes and boxType are distinct JSON keys mapped to distinct properties.
        /// </summary>
        [JsonProperty("boxTypes")]
        public string BoxTypes { get; set; }

        [JsonProperty("boxType")]
        public string BoxType { get; set; }

        [JsonProperty("boxNumber")]
        public string BoxNumber { get; set; }

        [JsonProperty("preferredCity")]
        public string PreferredCity { get; set; }

        [JsonProperty("preferredState")]
        public string PreferredState { get; set; }
    }
}

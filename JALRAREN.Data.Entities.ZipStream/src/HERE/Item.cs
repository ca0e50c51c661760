/*
 * Json.NET binds each HERE result object into Item and its nested Address, Position and Scoring by
 * the JsonProperty names. A missing nested object stays null and a missing number stays 0, so an
 * absent position reads as 0,0.
 */
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.HERE
{
    /// <summary>
    /// One result in the "items" array of a geocode or reverse-geocode reply.
    /// </summary>
    public class Item
    {
        [JsonProperty("title")]
        public string Title { get; set; }

        [JsonProperty("id")]
        public string Id { get; set; }

        /// <summary>
        /// The kind of match, kept as sent.
        /// </summary>
        [JsonProperty("resultType")]
        public string ResultType { get; set; }

        [JsonProperty("address")]
        public Address Address { get; set; }

        [JsonProperty("position")]
        public Position Position { get; set; }

        [JsonProperty("scoring")]
        public Scoring Scoring { get; set; }
    }

    /// <summary>
    /// Shares its name with other Address classes in sibling namespaces; the using directive
    /// decides which one a file gets.
    /// </summary>
    public class Address
    {
        /// <summary>
        /// The whole address on one line; the other members hold its parts.
        /// </summary>
        [JsonProperty("label")]
        public string Label { get; set; }

        [JsonProperty("countryCode")]
        public string CountryCode { get; set; }

        [JsonProperty("countryName")]
        public string CountryName { get; set; }

        /// <summary>
        /// The short state code, while State holds the full name.
        /// </summary>
        [JsonProperty("stateCode")]
        public string StateCode { get; set; }

        [JsonProperty("state")]
        public string State { get; set; }

        [JsonProperty("county")]
        public string County { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }

        [JsonProperty("district")]
        public string District { get; set; }

        [JsonProperty("street")]
        public string Street { get; set; }

        [JsonProperty("postalCode")]
        public string PostalCode { get; set; }

        /// <summary>
        /// Kept as text, so house numbers that are not plain numbers still bind unchanged.
        /// </summary>
        [JsonProperty("houseNumber")]
        public string HouseNumber { get; set; }
    }

    /// <summary>
    /// A point as HERE writes it: {"lat": .., "lng": ..}.
    /// </summary>
    public class Position
    {
        /// <summary>
        /// The JSON names lat and lng match those of the Google location, but this is a separate
        /// class.
        /// </summary>
        [JsonProperty("lat")]
        public double Lat { get; set; }

        [JsonProperty("lng")]
        public double Lng { get; set; }
    }

    public class Scoring
    {
        /// <summary>
        /// How well the result matches the query, from 0 to 1.
        /// </summary>
        [JsonProperty("queryScore")]
        public double QueryScore { get; set; }
    }
}

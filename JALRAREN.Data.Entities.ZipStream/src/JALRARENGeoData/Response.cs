using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.JALRARENGeoData
{
    /// <summary>
    /// Reply of the geodata service. Status is "success" when the request was served; Message
    /// tells why not (e.g. "Access Key Denied"). Results is read untyped and the client turns it
    /// into AddressVerification items.
    /// </summary>
    public class Response
    {
        [JsonProperty("status")]
        public string Status { get; set; }

        [JsonProperty("message")]
        public string Message { get; set; }

        [JsonProperty("results")]
        public object Results { get; set; }

        [JsonProperty("usage")]
        public Usage Usage { get; set; }
    }

    /// <summary>
    /// Token counts of the key: used so far and still available.
    /// </summary>
    public class Usage
    {
        [JsonProperty("used")]
        public long Used { get; set; }

        [JsonProperty("remaining")]
        public long Remaining { get; set; }
    }
}

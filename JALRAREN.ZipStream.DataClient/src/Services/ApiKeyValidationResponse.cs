/*
 * Holds the "status" and "error_message" values of a JSON response.
 */
using Newtonsoft.Json;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public class ApiKeyValidationResponse
    {
        [JsonProperty("status")]
        public string Status { get; set; }
        [JsonProperty("error_message")]
        public string ErrorMessage { get; set; }
    }
}

/*
 * Maps a JSON error body onto nested classes by their JsonProperty names. The top-level "error"
 * object carries a code, message and status plus a list of details. Each detail has a type, links,
 * a reason, a domain and metadata naming a service and a consumer.
 */
using System;
using System.Collections.Generic;

using Newtonsoft.Json;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public class ApiKeyErrorResponse
    {
        /// <summary>
        /// The whole "error" object lands here, and the property stays null when the body has no
        /// "error" key.
        /// </summary>
        [JsonProperty("error")]
        public Error ServiceError { get; set; }

        public class Error
        {
            [JsonProperty("code")]
            public int Code { get; set; }

            [JsonProperty("message")]
            public string Message { get; set; }

            [JsonProperty("status")]
            public string Status { get; set; }

            [JsonProperty("details")]
            public List<Detail> Details { get; set; }
        }

        public class Detail
        {
            [JsonProperty("@type")]
            public string Type { get; set; }

            [JsonProperty("links")]
            public List<Link> Links { get; set; }

            [JsonProperty("reason")]
            public string Reason { get; set; }

            [JsonProperty("domain")]
            public string Domain { get; set; }

            [JsonProperty("metadata")]
            public Metadata Metadata { get; set; }
        }

        public class Link
        {
            [JsonProperty("description")]
            public string Description { get; set; }

            [JsonProperty("url")]
            public string Url { get; set; }
        }

        public class Metadata
        {
            [JsonProperty("service")]
            public string Service { get; set; }

            [JsonProperty("consumer")]
            public string Consumer { get; set; }
        }

    }
}

/*
 * Top-level JSON shape of a geocode reply: the "items" array maps to the Items list.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace JALRAREN.Data.Entities.ZipStream.HERE
{
    public class Geocode
    {
        [JsonProperty("items")]
        public List<Item> Items { get; set; }
    }
}

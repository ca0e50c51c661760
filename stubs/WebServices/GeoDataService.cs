// Stands in for the maker's geodata service (geodata.example/api): address verification
// (geoverify, geoverifysingle) from the list of places, and token usage counting the verify
// requests served for each key against a set allowance.
using System.Collections.Generic;
using System.Linq;

namespace WebServices
{
    internal class GeoDataService
    {
        /// <summary>Tokens each key may spend; one verify request spends one.</summary>
        public const long Allowance = 1000;

        private readonly StandInServer server;
        private readonly Dictionary<string, long> used = new Dictionary<string, long>();

        public GeoDataService(StandInServer server)
        {
            this.server = server;
        }

        private object Usage(string key)
        {
            long n = Used(key);
            return new { used = n, remaining = Allowance - n };
        }

        public long Used(string key)
        {
            lock (used)
                return used.TryGetValue(key ?? "", out long n) ? n : 0;
        }

        public Reply Answer(Call call)
        {
            string key = call["key"], path = call.Path.ToLowerInvariant().TrimEnd('/');
            if (!server.KeyOk(key))
                return Reply.Json(new { status = "error", message = "Access Key Denied" });
            if (path == "/api/utility/tokenusage")
                return Reply.Json(new { status = "success", message = "", usage = Usage(key) });

            string delimiter = call["delimiter"].Length > 0 ? call["delimiter"] : ",";
            string addressIn, cityStateZipIn;
            if (path == "/api/geoverify")
            {
                addressIn = call["address"];
                cityStateZipIn = call["citystatezip"];
            }
            else if (path == "/api/geoverifysingle")
            {
                var parts = call["address"].Split(new[] { delimiter }, 2, System.StringSplitOptions.None);
                addressIn = parts[0].Trim();
                cityStateZipIn = parts.Length > 1 ? parts[1].Trim() : "";
            }
            else
                return Reply.Json(new { status = "error", message = "Unknown request" }, 404);

            lock (used)
            {
                if (Used(key) >= Allowance)
                    return Reply.Json(new { status = "error", message = "Token Limit Reached", usage = Usage(key) });
                used[key] = Used(key) + 1;
            }

            var m = Places.Find((addressIn + " " + cityStateZipIn).Replace(delimiter, " "));
            if (m == null)
                return Reply.Json(new { status = "success", message = "Address Not Found", results = new object[0], usage = Usage(key) });

            var p = m.Place;
            bool address = m.Level == "address", postal = address || m.Level == "postal", city = postal || m.Level == "city";
            string street = address ? p.Street : "", cityName = city ? p.City : "", zip = postal ? p.Zip : "", zip4 = address ? p.Zip4 : "";
            string cityStateZip = string.Join(" ", new[] { cityName, p.State, zip }.Where(s => s.Length > 0));
            var result = new Dictionary<string, object>
            {
                ["addressIn"] = addressIn,
                ["cityStateZipIn"] = cityStateZipIn,
                ["addressOut"] = street,
                ["streetAddressOut"] = street,
                ["cityStateZipOut"] = cityStateZip,
                ["fullAddressOut"] = string.Join(", ", new[] { street, cityStateZip }.Where(s => s.Length > 0)),
                ["city"] = cityName,
                ["state"] = p.State,
                ["zipcode"] = zip,
                ["zip4"] = zip4,
                ["addressType"] = address ? "S" : "",
                ["county"] = city ? p.County : "",
                ["countyFIPs"] = "",
                ["stateFIPs"] = "",
                ["timeZone"] = "",
                ["dpbc"] = "",
                ["congressionalDistrict"] = "",
                ["nineDigitZipcode"] = zip4.Length > 0 ? zip + "-" + zip4 : zip,
                ["boxTypes"] = "",
                ["boxType"] = "",
                ["boxNumber"] = "",
                ["preferredCity"] = cityName,
                ["preferredState"] = p.State
            };
            return Reply.Json(new { status = "success", message = "", results = new[] { result }, usage = Usage(key) });
        }
    }
}

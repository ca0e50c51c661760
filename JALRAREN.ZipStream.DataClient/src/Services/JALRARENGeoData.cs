/*
 * Wraps a remote geodata HTTP API for key checks, usage lookups and address verification. The two
 * verification methods build a query URL that doubles as the key into a process-wide cache. On a
 * cache miss they send a GET, parse the JSON into a Response with Newtonsoft, and re-parse its
 * Results as AddressVerification items. They then bump a request counter and cache successful
 * answers. Every call shares the key field, the request field and the counter.
 */
using JALRAREN.Common.Caching.GlobalCaching;
using JALRAREN.Data.Entities.ZipStream.JALRARENGeoData;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public class JALRARENGeoData
    {
        /// <summary>
        /// Overwritten by every network call, so only the latest request is kept here.
        /// </summary>
        private HttpWebRequest request;

        private string _geoDataKey;
        private string _ipAddress;
        /// <summary>
        /// Counts only verification calls that reached the server; cache hits, key validation and
        /// usage reads leave it unchanged.
        /// </summary>
        private long _geoDataRequestCount = 0;

        public JALRARENGeoData(string geoDataKey, string ipAddress)
        {
            _geoDataKey = geoDataKey;
            _ipAddress = ipAddress;
        }

        /// <summary>
        /// Cache keys are the full request URLs built by GeoVerify and GeoVerifySingle, so the
        /// caller must pass that exact URL to remove an entry.
        /// </summary>
        public void RemoveItem(string key)
        {
            GlobalCachingProvider.Instance.RemoveItem(key);
        }

        /// <summary>
        /// The cache is reached through a single shared Instance, so this clears entries cached by
        /// every JALRARENGeoData object.
        /// </summary>
        public void ClearGlobalCache()
        {
            GlobalCachingProvider.Instance.ClearCache();
        }

        /// <summary>
        /// The key is part of the URL and therefore of the cache key, so entries cached under an
        /// earlier key are not found after a change.
        /// </summary>
        public void SetUserKey(string geoDataKey)
        {
            _geoDataKey = geoDataKey;
        }

        /// <summary>
        /// Get the number of times the service has been hit
        /// </summary>
        /// <returns>the number of requests</returns>
        public long GeoDataRequestCount()
        {
            return _geoDataRequestCount;
        }

        /// <summary>
        /// Checks the geodata.example site for a valid key.
        /// </summary>
        public bool ValidateGeoDataKey(string key, out string errorMessage)
        {
            // Any exception, including the one GetResponse throws for an HTTP error status, is
            // reported as a connection failure rather than an invalid key.
            try
            {
                StringBuilder sUrl = new StringBuilder(ServiceBase.ServiceUrl("https://geodata.example/api/utility/tokenusage?", "ZALVARA_GEODATA_URL"));
                sUrl.Append("key=").Append(key);

                this.request = (HttpWebRequest) WebRequest.Create(sUrl.ToString());
                this.request.ContentType = "application/json";
                this.request.Method = "GET";

                HttpWebResponse response = (HttpWebResponse) this.request.GetResponse();
                Response geoDataResponse = null;

                using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                {
                    string result = streamReader.ReadToEnd();
                    geoDataResponse = JsonConvert.DeserializeObject<Response>(result);
                }

                // Only this exact message marks a key invalid; any other message, including a null
                // one, counts as valid.
                if (geoDataResponse.Message != "Access Key Denied")
                {
                    errorMessage = "";
                    return true;
                }

                errorMessage = "JALRARENGeoData key entered is not valid!";
                return false;
            }
            catch (Exception)
            {
                errorMessage = "We were unable to contact the JALRARENGeoData servers at geodata.example. Check your internet connection and that you are not using a proxy network.";
                return false;
            }
        }

        /// <summary>
        /// Sends the same request as ValidateGeoDataKey but returns the parsed Response and lets
        /// every exception reach the caller.
        /// </summary>
        public Response ReadUsage(string key)
        {
            StringBuilder sUrl = new StringBuilder(ServiceBase.ServiceUrl("https://geodata.example/api/utility/tokenusage?", "ZALVARA_GEODATA_URL"));
            sUrl.Append("key=").Append(key);

            this.request = (HttpWebRequest) WebRequest.Create(sUrl.ToString());
            this.request.ContentType = "application/json";
            this.request.Method = "GET";

            HttpWebResponse response = (HttpWebResponse) this.request.GetResponse();
            Response geoDataResponse = null;

            using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
            {
                string result = streamReader.ReadToEnd();
                geoDataResponse = JsonConvert.DeserializeObject<Response>(result);
            }

            return geoDataResponse;
        }

        /// <summary>
        /// Verify an address.
        /// </summary>
        /// <param name="address">the address</param>
        /// <param name="cityStateZip">the city state zip</param>
        /// <param name="delimiter">the delimiter</param>
        /// <param name="overrideCache">override cache</param>
        /// <returns>a response</returns>
        public Response GeoVerify(string address = "", string cityStateZip = "", string delimiter = ",", bool overrideCache = false)
        {
            // Parameters are appended in a fixed order, so the same inputs always give the same
            // cache key; for example, "1 Main St" is encoded as "1%20Main%20St".
            StringBuilder sUrl = new StringBuilder(ServiceBase.ServiceUrl("https://geodata.example/api/geoverify?", "ZALVARA_GEODATA_URL"));
            sUrl.Append("address=").Append(Uri.EscapeDataString(address));
            sUrl.Append("&citystatezip=").Append(Uri.EscapeDataString(cityStateZip));
            sUrl.Append("&delimiter=").Append(delimiter);
            sUrl.Append("&key=").Append(_geoDataKey);

            // With overrideCache set, the lookup is skipped but a successful answer is still
            // written back, which refreshes the cached entry.
            if (!overrideCache)
            {
                var result = GlobalCachingProvider.Instance.GetItem(sUrl.ToString());
                if (result != null) return (Response)result;
            }

            this.request = (HttpWebRequest)WebRequest.Create(sUrl.ToString());
            this.request.ContentType = "application/json";
            this.request.Method = "GET";

            HttpWebResponse response = (HttpWebResponse)this.request.GetResponse();
            Response geoDataResponse = null;

            using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
            {
                string result = streamReader.ReadToEnd();
                geoDataResponse = JsonConvert.DeserializeObject<Response>(result);
            }

            IEnumerable<AddressVerification> verifications = null;

            //Cast the results to AddressVerification if any exist
            if (geoDataResponse.Results != null)
            {
                verifications = JsonConvert.DeserializeObject<IEnumerable<AddressVerification>>(geoDataResponse.Results.ToString());
                geoDataResponse.Results = verifications;

            }
            // Increments on every call that got past the cache, whether or not the service
            // reported success.
            _geoDataRequestCount++;
            // Status is upper-cased so "success" in any casing matches; failed or empty answers
            // are not cached and are fetched again next time.
            if (geoDataResponse != null && geoDataResponse.Status.ToUpper() == "SUCCESS" && geoDataResponse.Results != null)
                GlobalCachingProvider.Instance.AddItem(sUrl.ToString(), geoDataResponse);

            return geoDataResponse;
        }

        /// <summary>
        /// Verify a single address from an address string
        /// </summary>
        public Response GeoVerifySingle(string address = "", string delimiter = ",", bool overrideCache = false)
        {
            // Follows the same cache, fetch, re-parse and count flow as GeoVerify, using one
            // address string with no citystatezip parameter. Its different path keeps its cache
            // entries apart from GeoVerify's.
            StringBuilder sUrl = new StringBuilder(ServiceBase.ServiceUrl("https://geodata.example/api/geoverifysingle?", "ZALVARA_GEODATA_URL"));
            sUrl.Append("address=").Append(Uri.EscapeDataString(address));
            sUrl.Append("&delimiter=").Append(delimiter);
            sUrl.Append("&key=").Append(_geoDataKey);

            if (!overrideCache)
            {
                var result = GlobalCachingProvider.Instance.GetItem(sUrl.ToString());
                if (result != null) return (Response)result;
            }

            this.request = (HttpWebRequest)WebRequest.Create(sUrl.ToString());
            this.request.ContentType = "application/json";
            this.request.Method = "GET";

            HttpWebResponse response = (HttpWebResponse)this.request.GetResponse();
            Response geoDataResponse = null;

            using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
            {
                string result = streamReader.ReadToEnd();
                geoDataResponse = JsonConvert.DeserializeObject<Response>(result);
            }

            //Cast the results to AddressVerification if any exist
            IEnumerable<AddressVerification> verifications = null;

            if (geoDataResponse.Results != null)
            {
                verifications = JsonConvert.DeserializeObject<IEnumerable<AddressVerification>>(geoDataResponse.Results.ToString());
                geoDataResponse.Results = verifications;

            }
            _geoDataRequestCount++;
            // Uses the same caching rule as GeoVerify: only a SUCCESS status with non-null results
            // is stored, under the full request URL.
            if (geoDataResponse != null && geoDataResponse.Status.ToUpper() == "SUCCESS" && geoDataResponse.Results != null)
                GlobalCachingProvider.Instance.AddItem(sUrl.ToString(), geoDataResponse);

            return geoDataResponse;
        }
    }
}

// Stands in for the web map services the DataClient's clients call (Bing Maps, Google Maps Platform, HERE
// and the geodata service): one HTTP listener on 127.0.0.1. A request's first path segment is the
// public host it was meant for (e.g. /dev.virtualearth.net/REST/v1/Locations?...), the rest is the
// public path and query; answers are computed from the list of places.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Web;
using Newtonsoft.Json;

namespace WebServices
{
    /// <summary>One request: the public path (unescaped), its query and its body.</summary>
    internal class Call
    {
        public string Path;
        public NameValueCollection Query;
        public string Body;
        public string Method;

        public string this[string name] => Query[name] ?? "";
    }

    internal class Reply
    {
        public int Status = 200;
        public string ContentType;
        public byte[] Body;

        public static Reply Json(object value, int status = 200) =>
            new Reply { Status = status, ContentType = "application/json; charset=utf-8", Body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(value)) };

        public static Reply Text(string text, int status) =>
            new Reply { Status = status, ContentType = "text/plain; charset=utf-8", Body = Encoding.UTF8.GetBytes(text) };

        public static Reply Png(int width, int height) =>
            new Reply { ContentType = "image/png", Body = Places.BlankPng(width, height) };
    }

    public class StandInServer : IDisposable
    {
        /// <summary>The set speed of every route (miles per hour).</summary>
        public const double SpeedMph = 50;

        private readonly HttpListener listener = new HttpListener();
        private readonly HashSet<string> keys;
        private readonly BingMapsService bing;
        private readonly GoogleService google;
        private readonly HereService here;
        private readonly GeoDataService geoData;

        /// <summary>
        /// Listens on http://127.0.0.1:port/. Only the keys given are accepted; with none given any
        /// non-empty key is.
        /// </summary>
        public StandInServer(int port, IEnumerable<string> acceptedKeys)
        {
            keys = new HashSet<string>(acceptedKeys ?? Enumerable.Empty<string>());
            BaseAddress = "http://127.0.0.1:" + port + "/";
            listener.Prefixes.Add(BaseAddress);
            bing = new BingMapsService(this);
            google = new GoogleService(this);
            here = new HereService(this);
            geoData = new GeoDataService(this);
        }

        public string BaseAddress { get; }

        /// <summary>
        /// The public map services check a key against the provider's accounts. Here a key passes
        /// if it is in the set given at start, or, with an empty set, if it is merely non-empty.
        /// </summary>
        internal bool KeyOk(string key) => !string.IsNullOrEmpty(key) && (keys.Count == 0 || keys.Contains(key));

        public void Start()
        {
            listener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            listener.Close();
        }

        private void Listen()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Handle(context));
            }
        }

        private void Handle(HttpListenerContext context)
        {
            Reply reply;
            try
            {
                string raw = context.Request.RawUrl;
                int q = raw.IndexOf('?');
                string path = Uri.UnescapeDataString(q < 0 ? raw : raw.Substring(0, q)).TrimStart('/');
                int slash = path.IndexOf('/');
                string host = (slash < 0 ? path : path.Substring(0, slash)).ToLowerInvariant();
                var call = new Call
                {
                    Path = slash < 0 ? "/" : path.Substring(slash),
                    Query = HttpUtility.ParseQueryString(q < 0 ? "" : raw.Substring(q + 1)),
                    Method = context.Request.HttpMethod
                };
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    call.Body = reader.ReadToEnd();

                // The public services are reached at their own host names. Here the host is taken
                // from the first path segment, and any host not listed gets a plain-text 404.
                switch (host)
                {
                    case "dev.virtualearth.net": reply = bing.Answer(call); break;
                    case "maps.googleapis.com":
                    case "routes.googleapis.com": reply = google.Answer(host, call); break;
                    case "geocode.search.hereapi.com":
                    case "router.hereapi.com":
                    case "maps.hereapi.com": reply = here.Answer(host, call); break;
                    case "geodata.example": reply = geoData.Answer(call); break;
                    default: reply = Reply.Text("No service at " + host, 404); break;
                }
            }
            catch (Exception ex)
            {
                reply = Reply.Text(ex.ToString(), 500);
            }

            try
            {
                context.Response.StatusCode = reply.Status;
                context.Response.ContentType = reply.ContentType;
                context.Response.ContentLength64 = reply.Body.Length;
                context.Response.OutputStream.Write(reply.Body, 0, reply.Body.Length);
                context.Response.Close();
            }
            catch (Exception)
            {
                // the client went away
            }
        }
    }
}

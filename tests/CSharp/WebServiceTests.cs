/*
 * Runs the DataClient's Bing, Google, HERE and geodata clients against a StandInServer on the
 * local machine and checks what each parses from its replies. One WebServicesFixture serves the
 * whole class: it builds the sample database, starts the server and sets the four URL variables
 * before any test creates a client. The tests cover geocoding, routing, map images, caching, error
 * text, results under a comma-decimal culture, request and usage counters, and key validation.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using JALRAREN.Data.Entities.ZipStream.BingMaps.Enums;
using JALRAREN.ZipStream.DataClient.Services;
using WebServices;
using Xunit;

namespace ZalvaRa.CSharp.Tests
{
    /// <summary>
    /// Starts the web services stand-in (stubs/WebServices) on a free 127.0.0.1 port and points
    /// every DataClient web client at it through the ZALVARA_*_URL settings. The clients keep their cache
    /// in the sample database.
    /// </summary>
    public class WebServicesFixture : IDisposable
    {
        /// <summary>
        /// Both keys are passed to the server at construction and so are accepted. UsageKey is used
        /// only by the geodata usage test, which keeps its counter apart from calls made with Key.
        /// </summary>
        public const string Key = "test-key";
        public const string UsageKey = "usage-key";
        private readonly StandInServer server;

        public WebServicesFixture()
        {
            // Made before the server starts, so the database exists before any client reads or
            // writes its cache.
            SampleDatabase.Make();
            // Port 0 makes the OS pick a free port. The listener is stopped again so that
            // StandInServer can bind that port.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            server = new StandInServer(port, new[] { Key, UsageKey });
            server.Start();
            // All four services share one base address, so a single server answers every client.
            foreach (var name in new[] { "ZALVARA_BING_URL", "ZALVARA_GOOGLE_URL", "ZALVARA_HERE_URL", "ZALVARA_GEODATA_URL" })
                Environment.SetEnvironmentVariable(name, server.BaseAddress);
        }

        public void Dispose()
        {
            // xUnit disposes a class fixture once, after the last test in the class, and that is
            // when the server shuts down.
            server.Dispose();
        }
    }

    /// <summary>The DataClient's Bing, Google, HERE and geodata clients against the web services stand-in (stubs/places.csv, 50 mph).</summary>
    public class WebServiceTests : IClassFixture<WebServicesFixture>
    {
        private const string Key = WebServicesFixture.Key;

        [Fact]
        public void BingGeocodesAndRoutes()
        {
            var bing = new BingMaps(Key, "127.0.0.1");

            var location = bing.GetLocationByQuery(out string error, "9336 Civic Center Dr, Beverly Hills, CA", out bool cached, true);
            Assert.Equal("", error);
            // Coordinates come back as latitude first, then longitude.
            Assert.Equal(new[] { 34.0901, -118.4065 }, location.ResourceSets[0].Resources[0].Point.Coordinates);
            Assert.Equal("90210", location.ResourceSets[0].Resources[0].Address.PostalCode);

            var route = bing.GetTravelRoute(out error, "90210", "94102", TravelModeType.Driving, OptimizeType.Time, DistanceUnitType.Miles, overrideCache: true);
            Assert.Equal("", error);
            // Great-circle miles from Beverly Hills to San Francisco City Hall, driven at 50 mph.
            Assert.Equal(339.589, route.ResourceSets[0].Resources[0].TravelDistance, 3);
            // 339.589 miles at 50 mph is about 6.7918 hours, which is 24450 seconds once rounded.
            Assert.Equal(24450, route.ResourceSets[0].Resources[0].TravelDuration);
            // Two requests on this instance, the geocode and the route. The map call comes later
            // and is not counted here.
            Assert.Equal(2, bing.BingMapsRequestCount());

            // More than 18 pins go in a POST body; the map is there when the call returns.
            var pins = Enumerable.Repeat("34.0901,-118.4065;66;1", 19);
            // Nineteen pins is one more than 18, and the width of 350 comes from the first number
            // in "350,350".
            Assert.Equal(350, bing.GetLocationGraphic(ImagerySetType.Road, "", 12, "350,350", false, pins).MapImage.Width);
        }

        [Fact]
        public void BingSnapsEachPointSent()
        {
            var bing = new BingMaps(Key, "127.0.0.1");

            var snapped = bing.GetSnapToRoad(out string error, new[] { "30.2957,-97.8156", "30.2428,-97.7658" }, TravelModeType.Driving, overrideCache: true);

            Assert.Equal("", error);
            // One snapped point comes back for each point sent, in the order sent.
            Assert.Equal(new[] { "Bee Caves Rd", "S Congress Ave" }, snapped.ResourceSets[0].Resources[0].SnappedPoints.Select(p => p.Name));
        }

        [Fact]
        public void GoogleGeocodesAndRoutesThroughWayPoints()
        {
            var google = new GoogleMapsApi(Key, "127.0.0.1");

            var place = google.GeoCodeGoogle(out string error, out bool cached, "200 N Spring St", "Los Angeles", "CA", overrideCache: true);
            Assert.Equal(new[] { "34.0614", "-118.2385", "200 N Spring St", "Los Angeles", "Los Angeles County" },
                new[] { place.Latitude, place.Longitude, place.Street, place.City, place.County });

            // The middle stop is a place name rather than coordinates, and three stops make the
            // two legs checked below.
            var route = google.GeoRouteGoogleWayPoints(out error, out cached, new[] { "34.0901,-118.4065", "Chicago, IL", "40.7506,-73.9971" }, overrideCache: true);
            Assert.Equal("", error);
            Assert.Equal("34.0901,-118.4065", route.RouteStart);
            Assert.Equal("40.7506,-73.9971", route.RouteEnd);
            Assert.Equal(2, route.Legs.Count);
            // Beverly Hills - Chicago - New York, great-circle miles at 50 mph.
            Assert.Equal(2460.517, route.TravelDistance, 3);
            // 2460.517 miles at 50 mph is about 49.2103 hours, which is 177157 seconds once
            // rounded. The duration comes back as a string.
            Assert.Equal("177157", route.TravelDuration);

            // Under a culture that writes 34,0901 the points are read the same.
            var culture = Thread.CurrentThread.CurrentCulture;
            // de-DE uses a comma as its decimal separator. The culture is restored in finally so
            // later tests do not inherit it.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                route = google.GeoRouteGoogleWayPoints(out error, out cached, new[] { "34.0901,-118.4065", "Chicago, IL", "40.7506,-73.9971" }, overrideCache: true);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            // The same distance as before shows that the coordinate text was parsed without regard
            // to the thread's culture.
            Assert.Equal(2460.517, route.TravelDistance, 3);

            // A zip missing from the local table goes to Google as text.
            Assert.Null(google.GeoRouteGoogleWayPoints(out error, out cached, new[] { "99999", "Chicago, IL" }, overrideCache: true));
            // The HTTP status line starts the error text and the route comes back null.
            Assert.StartsWith("HTTP 404 Not Found", error);

            // A refused key is told apart from a place not found.
            Assert.Null(new GoogleMapsApi("bad-key", "127.0.0.1").GeoCodeGoogle(out error, out cached, "200 N Spring St", "Los Angeles", "CA", overrideCache: true));
            // A bad key gives Google's REQUEST_DENIED status instead of an HTTP error text.
            Assert.Equal("REQUEST_DENIED", error);
        }

        [Fact]
        public void GoogleMapsAreDrawnAtTheAskedSize()
        {
            var google = new GoogleMapsApi(Key, "127.0.0.1");
            var wayPoints = new[] { "34.0901,-118.4065", "Chicago, IL" };

            // Google takes the size as "350x350", whereas Bing above takes "350,350".
            Assert.Equal(350, google.RoutingMap(out string error, out bool cached, wayPoints, mapSize: "350x350", overrideCache: true).Width);
            Assert.Equal("", error);
            // Without overrideCache, the same request is answered from the cache filled by the
            // call just above.
            google.RoutingMap(out error, out cached, wayPoints, mapSize: "350x350");
            Assert.True(cached);

            // A route Google can't find ends the map with its status.
            Assert.Null(google.RoutingMap(out error, out cached, new[] { "Nowhere Land", "Chicago, IL" }));
            // The map is null and the error holds Google's route status.
            Assert.Equal("NOT_FOUND", error);

            // A suite number ('#') stays in the place asked for.
            Assert.Equal(350, google.LocationMap(out error, out cached, "9336 Civic Center Dr #2, Beverly Hills", mapSize: "350x350", overrideCache: true).Width);
        }

        [Fact]
        public void HereGeocodesAndRoutesThroughWayPoints()
        {
            var here = new HereApi(Key, "127.0.0.1");

            var place = here.GeoCodeHere(out string error, out bool cached, "3500 Pan American Dr", "Miami", "FL", overrideCache: true);
            Assert.Equal(new[] { "25.7663", "-80.1917", "33131", "Miami-Dade" }, new[] { place.Latitude, place.Longitude, place.Zip, place.County });

            var route = here.RouteHereWayPoints(out error, out cached, new[] { "42.3576,-71.0636", "41.0262,-73.6282", "40.7506,-73.9971" }, overrideCache: true);
            Assert.Equal("", error);
            Assert.Equal("42.3576,-71.0636", route.RouteStart);
            Assert.Equal("40.7506,-73.9971", route.RouteEnd);
            // Boston - Greenwich - New York, great-circle miles at 50 mph.
            Assert.Equal(188.234, route.TravelDistance, 3);
            // 188.234 miles at 50 mph is about 3.7647 hours, which is 13553 seconds once rounded.
            Assert.Equal(13553, route.TravelDuration);
            // Distinct keeps first-seen order, so the decoded polyline must pass through the three
            // stops' latitudes in route order.
            Assert.Equal(new[] { 42.3576, 41.0262, 40.7506 }, HereApi.DecodePolyline(route.Polyline).Select(c => c.Latitude).Distinct());
            // Two requests on this instance so far, the geocode and the route.
            Assert.Equal(2, here.HereDataRequestCount());

            // A place that can't be geocoded ends the route with the geocoder's error.
            Assert.Null(here.RouteHere(out error, out cached, origin: "Nowhere Land", destination: "Chicago, IL", geocode: true, overrideCache: true));
            Assert.Equal("Invalid Address or Point", error);
            // A zip with no match fails the same way, giving the same geocoder error as an unknown
            // place.
            Assert.Null(here.RouteHere(out error, out cached, origin: "99999", destination: "Chicago, IL", geocode: true, overrideCache: true));
            Assert.Equal("Invalid Address or Point", error);

            // Under a culture that writes 25,7663 a geocoded place still joins as "lat,lng".
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                // If the geocoded latitude and longitude were written with the culture's comma,
                // the joined "lat,lng" text would gain extra commas. A non-null route with an
                // empty error shows it did not.
                Assert.NotNull(here.RouteHere(out error, out cached, origin: "3500 Pan American Dr, Miami, FL", destination: "Chicago, IL", geocode: true, overrideCache: true));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            Assert.Equal("", error);
        }

        [Fact]
        public void GeoDataVerifiesAnAddressAndCountsTheTokenUsed()
        {
            var geoData = new JALRARENGeoData(WebServicesFixture.UsageKey, "127.0.0.1");
            // Usage is read before the call, so the test depends only on the change and not on the
            // starting count.
            long usedBefore = geoData.ReadUsage(WebServicesFixture.UsageKey).Usage.Used;

            var verified = geoData.GeoVerify("1437 Bannock St", "Denver, CO", overrideCache: true);

            Assert.Equal("success", verified.Status);
            // Results is cast to a sequence of AddressVerification, and Single requires exactly
            // one match.
            var result = ((System.Collections.Generic.IEnumerable<JALRAREN.Data.Entities.ZipStream.JALRARENGeoData.AddressVerification>)verified.Results).Single();
            Assert.Equal(new[] { "80202", "Denver", "Denver CO 80202" }, new[] { result.Zipcode, result.County, result.CityStateZipOut });
            var usage = geoData.ReadUsage(WebServicesFixture.UsageKey).Usage;
            Assert.Equal(usedBefore + 1, usage.Used);
            // Remaining and Used are asserted to add up to 1000.
            Assert.Equal(1000 - usage.Used, usage.Remaining);
        }

        [Fact]
        public void EachValidateCallRefusesABadKeyAndTakesAGoodOne()
        {
            var bing = new BingMaps(Key, "127.0.0.1");
            var google = new GoogleMapsApi(Key, "127.0.0.1");
            var here = new HereApi(Key, "127.0.0.1");
            var geoData = new JALRARENGeoData(Key, "127.0.0.1");
            // Each row gives a service name, a call that validates a key and returns the result
            // with its error text, and the refusal text that service must give.
            var checks = new (string Name, Func<string, (bool, string)> Validate, string Refusal)[]
            {
                ("Bing", k => (bing.ValidateBingMapsKey(k, out string e), e), "Bing Maps key entered is not valid!"),
                ("Google geocoding", k => (google.ValidateGeocodingService(k, out string e), e), "The provided API key is invalid."),
                ("Google routes", k => (google.ValidateRoutingService(k, out string e), e), "API key not valid. Please pass a valid API key."),
                ("Google directions", k => (google.ValidateDirectionsService(k, out string e), e), "The provided API key is invalid."),
                ("Google static maps", k => (google.ValidateStaticMapsService(k, out string e), e), "The Google Maps Platform server rejected your request. The provided API key is invalid."),
                ("HERE", k => (here.ValidateHereApiKey(k, out string e), e), "Here Api key entered is not valid!"),
                ("geodata", k => (geoData.ValidateGeoDataKey(k, out string e), e), "JALRARENGeoData key entered is not valid!")
            };

            foreach (var check in checks)
            {
                var refused = check.Validate("bad-key");
                // The name is part of each tuple, so a failed assertion shows which service it
                // was.
                Assert.Equal((check.Name, false, check.Refusal), (check.Name, refused.Item1, refused.Item2));
                // The same validator must accept the fixture's key, so a refusal cannot pass
                // simply by refusing every key.
                Assert.Equal((check.Name, true), (check.Name, check.Validate(Key).Item1));
            }
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using JALRAREN.Data.Entities.ZipStream.Maptitude;
using JALRAREN.ZipStream.DataClient.Services;
using Xunit;

namespace ZalvaRa.CSharp.Tests
{
    /// <summary>The DataClient's Maptitude client against the Maptitude stand-in (stubs/JaldeLio.Connection, stubs/places.csv).</summary>
    public class MaptitudeTests
    {
        /// <summary>
        /// The fixed stops, in order, are shared by both route tests.
        /// </summary>
        private static readonly List<Location> ThreeStops = new List<Location>
        {
            new Location(34.0901, -118.4065), // Beverly Hills
            new Location(34.0614, -118.2385), // Los Angeles City Hall
            new Location(34.0480, -118.5265)  // Pacific Palisades
        };

        [Fact]
        public void LocatesAnAddressWithItsZipAndCounty()
        {
            using (var maptitude = new Maptitude(""))
            {
                Assert.True(maptitude.SuccessfullyLoaded);
                // The expected values repeat the input and add Los Angeles as the county.
                // Coordinates are compared to five decimal places.
                var location = maptitude.GetLocationByAddress("9336 Civic Center Dr", "Beverly Hills", "CA", "90210", false, 0);

                Assert.Null(location.ErrorMessage);
                Assert.Equal(34.0901, location.Latitude, 5);
                Assert.Equal(-118.4065, location.Longitude, 5);
                Assert.Equal(new[] { "9336 Civic Center Dr", "Beverly Hills", "CA", "90210", "Los Angeles" },
                    new[] { location.StreetDetails, location.City, location.State, location.Zipcode, location.County });
            }
        }

        [Fact]
        public void LocatesAZip()
        {
            using (var maptitude = new Maptitude(""))
            {
                var location = maptitude.GetLocationByPostalCode("78746", false, 0);

                Assert.Equal(30.2957, location.Latitude, 5);
                Assert.Equal(-97.8156, location.Longitude, 5);
                // Confidence is text naming the matched level and its score.
                Assert.Equal(new[] { "Austin", "TX", "78746", "Travis", "Zip Code, Score:1" },
                    new[] { location.City, location.State, location.Zipcode, location.County, location.Confidence });
            }
        }

        [Fact]
        public void RoutesThreeStopsInTheGivenOrder()
        {
            using (var maptitude = new Maptitude(""))
            {
                // Expects no error and a distance matching to three decimals. Value must equal
                // Distance for a route asked for by "DISTANCE".
                var route = maptitude.GetRoute(ThreeStops, "DISTANCE");

                Assert.Equal("", route.ErrorMessage);
                // Great-circle miles of the legs Beverly Hills - City Hall - Pacific Palisades.
                Assert.Equal(26.330, (double)route.Distance, 3);
                Assert.Equal(route.Distance, route.Value);
                // Each stop is an object array whose second item is itself an array. The second
                // item of that inner array must be 1, 2 and 3, showing the stops kept the order
                // they were given in.
                Assert.Equal(new object[] { 1, 2, 3 }, ((object[])route.Stops).Select(s => ((object[])((object[])s)[1])[1]));
            }
        }

        [Fact]
        public void SavesTheRouteMap()
        {
            using (var maptitude = new Maptitude(""))
            {
                // Starts one second early, so a file time stamp rounded down still counts as
                // written by this call.
                var start = DateTime.UtcNow.AddSeconds(-1);
                var route = maptitude.GetRoute(ThreeStops, saveMap: true);

                Assert.Equal("", route.ErrorMessage);
                Assert.True(File.GetLastWriteTimeUtc(route.MapFilePath) >= start);
            }
        }

        [Fact]
        public void AnUnknownAddressIsNotFound()
        {
            using (var maptitude = new Maptitude(""))
            {
                var location = maptitude.GetLocationByAddress("1 Nowhere Rd", "Nowhere", "ZZ", "", false, 0);

                // An unknown city and state give a location that carries this message.
                Assert.Equal("City & State Not Found", location.ErrorMessage);
            }
        }

        [Fact]
        public void AnUnknownZipGivesNoLocation()
        {
            using (var maptitude = new Maptitude(""))
            {
                // An unknown ZIP, unlike an unknown address, gives null rather than a location
                // with an error.
                Assert.Null(maptitude.GetLocationByPostalCode("99999", false, 0));
            }
        }

        [Fact]
        public void LayerDataOldReadsEveryFieldOfTheArea()
        {
            using (var maptitude = new Maptitude(""))
            {
                // The Beverly Hills point falls in the Los Angeles county area. The first row's
                // Name field holds it.
                var table = maptitude.GetLayerDataOLD("County", new Location(34.0901, -118.4065));

                Assert.Equal("Los Angeles", table.Rows[0]["Name"]);
            }
        }
    }
}

/*
 * Unit tests for the utilities library: the settings upgrades and the registry helper, the pattern
 * formatter, the ACO and BruteForce tour solvers, and the one-line address parser. The route tests
 * build City lists with Square and compare routes through Keys as joined key strings, so a route's
 * order shows up in a short text such as "ACBD". Each test that writes files or registry values
 * removes them in a finally block.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using JALRAREN.ZipStream.Utilities;
using JALRAREN.ZipStream.Utilities.AddressParser;
using JALRAREN.ZipStream.Utilities.Helpers;
using JALRAREN.ZipStream.Utilities.RouteOptimization;
using Microsoft.Win32;
using Xunit;

namespace ZalvaRa.CSharp.Tests
{
    public class UtilitiesTests
    {
        /// <summary>
        /// The trailing backslash is part of the node path handed to RegistryHelper.
        /// </summary>
        private const string Key = @"SOFTWARE\JALRARENTechnologies\ZalvaRa\";

        [Fact]
        public void VersionUpgradesRemoveTheOldServiceFileAndHereStartTime()
        {
            string oldFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "/ZalvaRa/";
            // Remembered so that cleanup deletes the old folder only when this test created it,
            // and never a folder that was already there.
            bool existed = Directory.Exists(oldFolder);
            Directory.CreateDirectory(oldFolder);
            File.WriteAllText(oldFolder + "JALRAREN.ZipStream.DataService.exe", "");
            RegistryHelper.SetValue(Key, "HereStartTime", "08:00");
            try
            {
                // Both upgrades run in this order. Afterwards the old data service file must be
                // gone and HereStartTime must read back as empty.
                VersionUpgrades.Version21Update();
                VersionUpgrades.Version552Update();
                Assert.False(File.Exists(oldFolder + "JALRAREN.ZipStream.DataService.exe"));
                // RegistryHelper.GetValue gives "" for a value that was cleared, deleted or never
                // present, as the next test also shows.
                Assert.Equal("", RegistryHelper.GetValue(Key, "HereStartTime"));
            }
            finally
            {
                if (!existed) Directory.Delete(oldFolder, true);
            }
        }

        [Fact]
        public void RegistryHelperSetsReadsAndDeletesValues()
        {
            // A node apart from Key, so deleting its whole subtree at the end leaves the values
            // under Key untouched.
            const string node = @"SOFTWARE\JALRARENTechnologies\ZalvaRaTests\";
            try
            {
                Assert.True(RegistryHelper.SetValue(node, "Name", "value"));
                Assert.Equal("value", RegistryHelper.GetValue(node, "Name"));
                RegistryHelper.DeleteValue(node, "Name");
                Assert.Equal("", RegistryHelper.GetValue(node, "Name"));
                Assert.Equal("", RegistryHelper.GetValue(@"SOFTWARE\JALRARENTechnologies\NoSuchKey\", "Name"));
            }
            finally
            {
                // With false as the second argument, DeleteSubKeyTree does not throw when the node
                // is already gone, for example after a failed SetValue.
                Registry.CurrentUser.DeleteSubKeyTree(node, false);
            }
        }

        [Fact]
        public void CustomStringFormatterPutsDigitsIntoThePattern()
        {
            // The dots are dropped, leaving the ten digits 5125551234, which fill the ten # slots
            // in order.
            Assert.Equal("(512) 555-1234", CustomStringFormatter.Format("512.555.1234", "(###) ###-####", out string cleaned));
            Assert.Equal("5125551234", cleaned);
            Assert.Equal("555-1234", string.Format(new CustomStringFormatter(), "{0:###-####}", "5551234"));
            Assert.Equal("5551234", string.Format(new CustomStringFormatter(), "{0}", "5551234"));
            // Five digits cannot fill ten # slots, so both the result and the cleaned text come
            // back empty.
            Assert.Equal("", CustomStringFormatter.Format("51255", "(###) ###-####", out cleaned));
            Assert.Equal("", cleaned);
        }

        [Fact]
        public void CustomStringFormatterValidatesEveryCharacter()
        {
            // Each character is checked against its pattern slot: K, A and B sit on *, the digits
            // sit on #, and the literal space is matched but left out of the cleaned text.
            Assert.True(CustomStringFormatter.Validate("K1A 0B1", "*#* #*#", out string cleaned));
            Assert.Equal("K1A0B1", cleaned);
            // The backslash makes the first # a literal, so "#" is matched and dropped and only 5
            // fills the digit slot.
            Assert.True(CustomStringFormatter.Validate("#5", @"\##", out cleaned));
            Assert.Equal("5", cleaned);
            Assert.False(CustomStringFormatter.Validate("K1A-0B1", "*#* #*#", out cleaned));
            // The first fails on '-' where the pattern has a space; the second has five characters
            // against a ten-character pattern.
            Assert.False(CustomStringFormatter.Validate("12345", "#####-####", out cleaned));
        }

        /// <summary>The corners of a unit square, listed out of order: the best closed tour is 4 long.</summary>
        private static List<City> Square(params string[] extra) =>
            new[] { ("A", 0, 0), ("B", 1, 1), ("C", 0, 1), ("D", 1, 0) }.Select(c => new City(c.Item1, c.Item2, c.Item3, new Point2(c.Item2, c.Item3)))
                .Concat(extra.Select(key => new City(key, 0, 0, new Point2(0, 0)))).ToList();

        /// <summary>
        /// Concatenates the keys in route order, so each route can be compared as a single string.
        /// </summary>
        private static string Keys(IEnumerable<City> route) => string.Concat(route.Select(c => c.GetKey()));

        [Fact]
        public void AcoFindsTheShortestTourFromTheFirstCity()
        {
            var aco = new ACO();
            aco.SetCities(Square());
            aco.Calculate();
            // In the closed tour A(0,0), C(0,1), B(1,1), D(1,0) and back to A, each of the four
            // sides is 1 long. The list order A, B, C, D starts with the diagonal A to B, so that
            // order cannot be the answer.
            Assert.Equal(4, aco.BestRouteDistance(), 6);
            // Both directions around the square are 4 long and start at A, so either one passes.
            Assert.Contains(Keys(aco.BestRoute()), new[] { "ACBD", "ADBC" });
        }

        [Fact]
        public void AcoRoundTripStartsAndEndsAtTheFirstCity()
        {
            var aco = new ACO();
            // An extra city with the key "A" at (0,0) is expected as the closing stop, which turns
            // the tour into a round trip.
            aco.SetCities(Square("A"));
            aco.Calculate();
            Assert.Contains(Keys(aco.BestRoute()), new[] { "ACBDA", "ADBCA" });
        }

        [Fact]
        public void AcoVisitsEveryCityOnceWhenTwoShareAPlace()
        {
            // Both i = 0 and i = 1 map to x = max(i - 1, 0) = 0, so C0 and C1 share the point
            // (0,0).
            var cities = Enumerable.Range(0, 20).Select(i => new City("C" + i, 0, i, new Point2(Math.Max(i - 1, 0), 0))).ToList();
            var aco = new ACO();
            aco.SetCities(cities);
            aco.Calculate();
            // The keys are sorted on both sides, so the test checks only that each of the 20
            // cities appears exactly once, whatever the order.
            Assert.Equal(cities.Select(c => c.GetKey()).OrderBy(k => k), aco.BestRoute().Select(c => c.GetKey()).OrderBy(k => k));
        }

        [Fact]
        public void BruteForceFindsTheShortestTourFromTheFirstCity()
        {
            var bruteForce = new BruteForce();
            bruteForce.SetCities(Square());
            bruteForce.Calculate();
            Assert.Equal(4, bruteForce.BestRouteDistance(), 6);
            Assert.Contains(Keys(bruteForce.BestRoute()), new[] { "ACBD", "ADBC" });
        }

        [Fact]
        public void BruteForceKeepsTheLastCityLastWhenAsked()
        {
            var bruteForce = new BruteForce { ForceEndCity = true };
            // The cities lie on a line at A=0, B=2, C=1, D=3, and D must stay last.
            bruteForce.SetCities(new[] { ("A", 0), ("B", 2), ("C", 1), ("D", 3) }.Select(c => new City(c.Item1, 0, c.Item2, new Point2(c.Item2, 0))).ToList());
            bruteForce.Calculate();
            Assert.Equal("ACBD", Keys(bruteForce.BestRoute()));
            // A to C to B to D is 1+1+1 = 3, and the way back from D to A adds 3, giving 6. The
            // other orders that end at D are longer: A, B, C, D gives 2+1+2+3 = 8.
            Assert.Equal(6, bruteForce.BestRouteDistance(), 6);
        }

        private static string[] Parts(AddressParseResult result) => new[] { result.StreetLine, result.City, result.State, result.Zip };

        [Fact]
        public void AddressParserSplitsAOneLineAddress()
        {
            var parser = new AddressParser();
            Assert.Equal(new[] { "3301 Bee Caves Rd", "Austin", "TX", "78746" }, Parts(parser.ParseAddress("3301 Bee Caves Rd, Austin, TX 78746")));
            // This input has no commas and spells the state out in full, yet the parser returns
            // the two-letter code.
            Assert.Equal(new[] { "9336 Civic Center Dr", "Beverly Hills", "CA", "90210" }, Parts(parser.ParseAddress("9336 Civic Center Dr Beverly Hills California 90210")));
        }

        [Fact]
        public void AddressParserGivesNullWithoutAZipOrACityAndState()
        {
            var parser = new AddressParser();
            // With neither a zip nor a city and state, the parser returns null rather than a
            // partly filled result; empty input does the same.
            Assert.Null(parser.ParseAddress("just some words"));
            Assert.Null(parser.ParseAddress(""));
        }
    }
}

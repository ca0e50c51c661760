/*
 * Checks FeedManager against the sample database: listing feeds and settings, running SQL,
 * applying an update file, backing up and restoring the US tables, and removing the Canadian demo.
 * SampleDatabase rebuilds the database from ZalvaRa.sql when xUnit creates the class fixture and
 * again when it disposes it after the last test. The test class constructor rebuilds it before
 * every test as well, so a test that drops, renames or replaces tables leaves nothing behind for
 * the next one. Each test opens its own FeedManager and disposes it before it ends.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using JALRAREN.Data.Entities.ZipStream;
using JALRAREN.ZipStream.DataClient;
using Xunit;

// The tests share the data folder, the registry and the sample ZalvaRa.db, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ZalvaRa.CSharp.Tests
{
    /// <summary>The sample ZalvaRa.db, made from ZalvaRa.sql through FeedManager as stubs/setup.sh does.</summary>
    public class SampleDatabase : IDisposable
    {
        /// <summary>
        /// Ends in a slash, so the tests build file paths by plain concatenation, as with the log
        /// file and update.db below.
        /// </summary>
        public static readonly string DataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "/JALRARENTechnologies/ZalvaRa/";

        public SampleDatabase() { Make(); }

        /// <summary>Leaves the sample data as the tests found it.</summary>
        public void Dispose() { Make(); }

        /// <summary>
        /// The script is cut at every semicolon and each non-blank piece is run as its own
        /// statement through ExecuteSql. The empty piece after the final semicolon is skipped.
        /// </summary>
        public static void Make()
        {
            // Creates the folder first, so that on a machine where it does not yet exist the files
            // the tests later read from it, such as ZalvaRaService.log and update.db, have a place
            // to go.
            Directory.CreateDirectory(DataFolder);
            string sql = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZalvaRa.sql"));
            using (var feedManager = new FeedManager())
                foreach (var statement in sql.Split(';'))
                    if (statement.Trim().Length > 0)
                        feedManager.ExecuteSql(statement);
        }
    }

    public class FeedManagerTests : IClassFixture<SampleDatabase>
    {
        /// <summary>
        /// xUnit makes a new instance of the class for each test, so this runs before every test,
        /// while the fixture runs Make only once before the first test and once after the last.
        /// </summary>
        public FeedManagerTests() { SampleDatabase.Make(); }

        /// <summary>
        /// Used after backup, restore and removal to see which feed names are present, including
        /// the renamed _bak ones.
        /// </summary>
        private static List<string> FeedNames(FeedManager feedManager) => feedManager.GetDataFeeds(true).Select(f => f.FeedName).ToList();

        [Fact]
        public void ReadsFeedsAndSettingsFromTheSampleData()
        {
            using (var feedManager = new FeedManager())
            {
                // Sorting with StringComparer.Ordinal makes the check independent of the order
                // GetDataFeeds returns. Ordinal order compares character codes, so "CDXACSCBSA"
                // comes before "CDXACSCounty" because 'B' sorts before 'o'. A prefix sorts first,
                // so "JALRARENCensus2" comes before "JALRARENCensus2010".
                var feeds = feedManager.GetDataFeeds();
                Assert.Equal(new[] { "CDXACSCBSA", "CDXACSCounty", "CDXACSPlace", "CDXACSState", "CDXACSZCTA", "CDXCBSA",
                    "JALRARENAreaCode", "JALRARENCanada", "JALRARENCensus", "JALRARENCensus2", "JALRARENCensus2010", "JALRARENCensus2020",
                    "JALRARENCity", "JALRARENCounty", "JALRARENState", "JALRARENTract", "JALRARENZipCode", "JALRARENZipCodePremium" },
                    feeds.Select(f => f.FeedName).OrderBy(n => n, StringComparer.Ordinal));
                Assert.Equal("ZipCode", feeds.Single(f => f.FeedName == "JALRARENZipCode").AvailableDataFields[0].FieldName);

                // The settings row named Premium is compared field by field. The published date is
                // compared as text and IsInternational as the bool false.
                var premium = feedManager.GetDatabaseSettings().Single(s => s.DatabaseName == "Premium");
                Assert.Equal(new object[] { "2024.1", "2024-01-15", false, "5" },
                    new object[] { premium.VersionNumber, premium.PublishedDate, premium.IsInternational, premium.PostalCodeFormat });
            }
        }

        [Fact]
        public void ExecuteSqlReturnsTheRowsOrAnEmptyTableWithTheErrorLogged()
        {
            using (var feedManager = new FeedManager())
            {
                // The returned table is always named ResponseData, and ItemArray keeps the column
                // order of the SELECT.
                var data = feedManager.ExecuteSql("SELECT City, CountyName FROM JALRARENZipCode WHERE ZipCode = '78704'");
                Assert.Equal("ResponseData", data.TableName);
                Assert.Equal(new object[] { "Austin", "Travis" }, data.Rows[0].ItemArray);

                // A failing statement does not throw. The test expects an empty table back and an
                // "ExecuteSql Error" entry in the service log in the data folder.
                var failed = feedManager.ExecuteSql("SELECT Nothing FROM NoSuchTable");
                Assert.Equal(0, failed.Rows.Count);
                Assert.Contains("ExecuteSql Error", File.ReadAllText(SampleDatabase.DataFolder + "ZalvaRaService.log"));
            }
        }

        [Fact]
        public void UpdateDatabaseReplacesTablesAndTheTierSettingFromAnUpdateFile()
        {
            string updateFile = SampleDatabase.DataFolder + "update.db";
            // Removes any update file left from an earlier run, so ATTACH below creates a new one.
            File.Delete(updateFile);
            try
            {
                using (var feedManager = new FeedManager())
                {
                    // An attached database takes the main database's key, so the update file is encrypted like a real one.
                    feedManager.ExecuteSql($"ATTACH DATABASE '{updateFile}' AS upd");
                    // The update file gets a JALRARENState holding only the NJ row and a Settings
                    // row raising Premium to 2025.1. Detaching afterwards closes the file before
                    // UpdateDatabase reads it.
                    feedManager.ExecuteSql("CREATE TABLE upd.JALRARENState AS SELECT * FROM JALRARENState WHERE State = 'NJ'");
                    feedManager.ExecuteSql("CREATE TABLE upd.Settings AS SELECT 'Premium' AS DatabaseName, '2025.1' AS VersionNumber, '2025-03-01' AS PublishedDate, 0 AS IsInternational, '5' AS PostalCodeFormat");
                    feedManager.ExecuteSql("DETACH DATABASE upd");

                    var progress = new List<int>();
                    // The callback only records each percentage reported, so the test can check
                    // that the update got to 100.
                    feedManager.UpdateDatabase((percent, message) => progress.Add(percent), new DatabaseUpdate(true, "update.db", "Premium Data"));

                    Assert.Contains(100, progress);
                    // After the update only NJ remains, which shows the table was replaced by the
                    // file's copy rather than merged with it.
                    Assert.Equal(new object[] { "NJ" }, feedManager.ExecuteSql("SELECT State FROM JALRARENState").Rows.Cast<System.Data.DataRow>().Select(r => r[0]));
                    // The Premium setting takes the file's version while the Canadian row keeps
                    // 2024.1. Sorting makes the check independent of row order.
                    Assert.Equal(new[] { "Canadian 2024.1", "Premium 2025.1" },
                        feedManager.GetDatabaseSettings().Select(s => s.DatabaseName + " " + s.VersionNumber).OrderBy(s => s));
                }
            }
            finally
            {
                // Runs even when an assertion fails, so no update file stays in the data folder.
                File.Delete(updateFile);
            }
        }

        [Fact]
        public void BackupThenRestoreUSDatabaseBringsBackTheZipTablesAndSettings()
        {
            using (var feedManager = new FeedManager())
            {
                // The backup is expected to rename the US ZIP tables with a _bak suffix and to
                // empty the settings, so GetDatabaseSettings returns nothing.
                feedManager.BackupUSDatabase();
                var backedUp = FeedNames(feedManager);
                Assert.Contains("JALRARENZipCode_bak", backedUp);
                Assert.Contains("JALRARENZipCodePremium_bak", backedUp);
                Assert.DoesNotContain("JALRARENZipCode", backedUp);
                Assert.Empty(feedManager.GetDatabaseSettings());

                // Restoring must bring back the original names with no _bak name left, both
                // setting rows, and the 25 ZIP rows of the sample data.
                feedManager.RestoreUSDatabase();
                var restored = FeedNames(feedManager);
                Assert.Contains("JALRARENZipCode", restored);
                Assert.Contains("JALRARENZipCodePremium", restored);
                Assert.DoesNotContain(restored, name => name.EndsWith("_bak"));
                Assert.Equal(2, feedManager.GetDatabaseSettings().Count);
                Assert.Equal(25, Convert.ToInt32(feedManager.ExecuteSql("SELECT COUNT(*) FROM JALRARENZipCode").Rows[0][0]));
            }
        }

        [Fact]
        public void RemoveCanadianDemoDropsItsTableAndSettingOnly()
        {
            using (var feedManager = new FeedManager())
            {
                // Only the Canadian feed and its setting go. The Premium setting must stay.
                feedManager.RemoveCanadianDemo();

                Assert.DoesNotContain("JALRARENCanada", FeedNames(feedManager));
                Assert.Equal(new[] { "Premium" }, feedManager.GetDatabaseSettings().Select(s => s.DatabaseName));
            }
        }
    }
}

/*
 * Tests three JaldeLio types. MapParameters must write every field to a file and read it back
 * unchanged. Cast must convert between Hashtables and GISDK arrays and give null for values that
 * are not arrays. ConnectionStatus must list its values both as text and as XML.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using JaldeLio;
using Xunit;

namespace ZalvaRa.CSharp.Tests
{
    public class JaldeLioTests
    {
        [Fact]
        public void MapParametersAreWrittenAndReadBack()
        {
            var written = new MapParameters
            {
                application = "Maptitude", file = "ZalvaRa.map", scope = "30.29 -97.81 5 Miles", height = "5", width = "8", units = "Miles",
                layer = "ZIP Codes", field = "ZIP", value = "78746", corners = "30.2 -97.9 30.4 -97.7", projParams = "NAD83", projName = "Lat/Lon", copyright = "Sample"
            };
            string file = Path.GetTempFileName();
            try
            {
                Assert.True(written.Serialize(file));
                var read = new MapParameters(file);
                // Every public field is compared through reflection, so a field that Serialize or
                // the file constructor leaves out makes the test fail.
                var fields = typeof(MapParameters).GetFields();
                Assert.Equal(fields.Select(f => f.GetValue(written)), fields.Select(f => f.GetValue(read)));
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void CastConvertsBetweenTablesAndGisdkArraysAndGivesNullForNoArray()
        {
            var table = new Hashtable { { "Scope", "Austin" }, { "Width", 8 } };
            // Round trip from Hashtable to array and back. Width must come back as the int 8,
            // because a boxed value of another numeric type would not compare equal.
            object array = Cast.ToArray(table);
            Assert.Equal(8, Cast.ToTable(array)["Width"]);
            Assert.Equal("Austin", Cast.ToDictionary(array)["Scope"]);

            // DBNull, a plain string and null give null rather than throwing.
            Assert.Null(Cast.ToTable(DBNull.Value));
            Assert.Null(Cast.ToDictionary("not an array"));
            Assert.Null(Cast.ToArray(null));
        }

        [Fact]
        public void ConnectionStatusListsEveryValueAsTextAndAsXml()
        {
            var status = new ConnectionStatus
            {
                LastConnection = true, LastConnectionID = 7, LastQueueSize = 1, LastWaitSeconds = 2, MaxConnections = 8,
                MaxQueueSize = 16, MaxWaitSeconds = 30, NumConnections = 3, StartTime = 5
            };
            // One "Name : value" line per property, joined with \n and with no trailing newline.
            // The bool is written as True.
            Assert.Equal("LastConnection : True\nLastConnectionID : 7\nLastQueueSize : 1\nLastWaitSeconds : 2\nMaxConnections : 8\n" +
                "MaxQueueSize : 16\nMaxWaitSeconds : 30\nNumConnections : 3\nStartTime : 5", status.ToString());
            // The XML has an element named after each property, holding the value as text.
            Assert.Equal("30", XElement.Parse(status.ToXML()).Element("MaxWaitSeconds").Value);
        }
    }
}

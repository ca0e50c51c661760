// Stand-in for JaldeLio.Connection of the Maptitude mapping program's .NET client library: it
// "connects" to an in-process GISDK stand-in (GisdkApplication) instead of a running Maptitude.
using System.Collections;

namespace JaldeLio
{
    public class Connection
    {
        public string MappingServer { get; set; }

        /// <summary>The GISDK object of the connected program; null until Open succeeds.</summary>
        public dynamic Gisdk { get; private set; }

        /// <summary>Only "Maptitude" is served. The GISDK log file is not written.</summary>
        public bool Open(string logFile)
        {
            if (MappingServer != "Maptitude")
                return false;
            Gisdk = new GisdkApplication();
            return true;
        }

        public void Close()
        {
            Gisdk = null;
        }

        /// <summary>A GISDK options array ([name, value] pairs) as a Hashtable.</summary>
        public static Hashtable ArrayToTable(object gisdkArray)
        {
            var table = new Hashtable();
            foreach (object[] pair in (object[])gisdkArray)
                table[pair[0]] = pair[1];
            return table;
        }

        /// <summary>A Hashtable as a GISDK options array of [name, value] pairs.</summary>
        public static object TableToArray(Hashtable table)
        {
            var array = new object[table.Count];
            int i = 0;
            foreach (DictionaryEntry entry in table)
                array[i++] = new object[] { entry.Key, entry.Value };
            return array;
        }
    }
}

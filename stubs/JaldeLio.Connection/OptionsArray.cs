// Stand-in for JaldeLio.OptionsArray of the Maptitude mapping program's .NET client library: a GISDK
// options array, that is a list of [name, value] pairs read and written by name.
using System;
using System.Collections.Generic;

namespace JaldeLio
{
    public class OptionsArray
    {
        private readonly List<object[]> pairs = new List<object[]>();

        public OptionsArray()
        {
        }

        public OptionsArray(object[] gisdkArray)
        {
            if (gisdkArray != null)
                foreach (object[] pair in gisdkArray)
                    pairs.Add(new[] { pair[0], pair[1] });
        }

        /// <summary>A missing name reads as null; setting an existing name replaces its value.</summary>
        public object this[string name]
        {
            get { return Find(name)?[1]; }
            set
            {
                var pair = Find(name);
                if (pair == null) pairs.Add(new object[] { name, value });
                else pair[1] = value;
            }
        }

        public Dictionary<string, object> ToDictionary()
        {
            var dictionary = new Dictionary<string, object>();
            foreach (var pair in pairs)
                dictionary[(string)pair[0]] = pair[1];
            return dictionary;
        }

        internal static OptionsArray From(object options)
        {
            return options as OptionsArray ?? new OptionsArray(options as object[]);
        }

        private object[] Find(string name)
        {
            return pairs.Find(p => string.Equals((string)p[0], name, StringComparison.OrdinalIgnoreCase));
        }
    }
}

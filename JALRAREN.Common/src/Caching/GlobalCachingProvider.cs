using System.Collections.Concurrent;

namespace JALRAREN.Common.Caching.GlobalCaching
{
    /// <summary>
    /// One process-wide cache of answers, keyed by text (the service clients use the request URL).
    /// </summary>
    public sealed class GlobalCachingProvider
    {
        private static readonly GlobalCachingProvider _instance = new GlobalCachingProvider();
        private readonly ConcurrentDictionary<string, object> _items = new ConcurrentDictionary<string, object>();

        private GlobalCachingProvider()
        {
        }

        public static GlobalCachingProvider Instance
        {
            get { return _instance; }
        }

        /// <summary>
        /// The cached item, or null when the key is not cached.
        /// </summary>
        public object GetItem(string key)
        {
            object value;
            return _items.TryGetValue(key, out value) ? value : null;
        }

        /// <summary>
        /// Adds the item, replacing any item already cached under the key.
        /// </summary>
        public void AddItem(string key, object value)
        {
            _items[key] = value;
        }

        public void RemoveItem(string key)
        {
            object value;
            _items.TryRemove(key, out value);
        }

        public void ClearCache()
        {
            _items.Clear();
        }
    }
}

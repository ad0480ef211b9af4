/*
 * Keeps objects in memory by cache name and key, one concurrent dictionary per name, shared
 * through the static Instance. Both calls create the named cache on first use and return
 * already-completed tasks, so awaiting them never waits.
 */
using System.Collections.Concurrent;
using System.Threading.Tasks;

namespace ZALNOVIO.Client.Services.Caching
{
    /// <summary>
    /// Process-wide in-memory cache of named caches. A miss returns null.
    /// </summary>
    public class CacheService
    {
        public static CacheService Instance { get; } = new CacheService();

        private readonly ConcurrentDictionary<string, ConcurrentDictionary<string, object>> caches = new ConcurrentDictionary<string, ConcurrentDictionary<string, object>>();

        public Task<T> GetCacheItem<T>(string key, string cacheName) where T : class
        {
            object item;
            // A missing key leaves item null, and an item of another type also comes back null
            // through the as cast.
            caches.GetOrAdd(cacheName, name => new ConcurrentDictionary<string, object>()).TryGetValue(key, out item);
            return Task.FromResult(item as T);
        }

        public Task AddCacheItem<T>(string key, string cacheName, T item) where T : class
        {
            caches.GetOrAdd(cacheName, name => new ConcurrentDictionary<string, object>())[key] = item;
            return Task.CompletedTask;
        }
    }
}

namespace ZALNOVIO.Client.Services.Caching.Classes.Caching.Models
{
    /// <summary>A cached int; Value is null when there is none.</summary>
    public class CacheInt32
    {
        public CacheInt32(int? value)
        {
            Value = value;
        }

        public int? Value { get; private set; }

        /// <summary>
        /// Gives 0 when Value is null, so ToInt cannot tell no value from a cached 0.
        /// </summary>
        public int ToInt { get { return Value.GetValueOrDefault(); } }
    }
}

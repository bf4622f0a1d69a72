/*
 * Reaches the generic cache in the alias module's assembly by reflection, fills it past what it
 * holds, and checks that it evicts the entry used longest ago, a read counting as a use.
 */
using System;
using Jallavik.Cms.URLAliasing;
using Xunit;

namespace Jallavik.Cms.UrlAliasing.Tests
{
    /// <summary>
    /// The size-limited cache (internal to the part) that the manual and automatic alias lookups
    /// keep their targets in.
    /// </summary>
    public class AliasCacheTests
    {
        [Fact]
        public void AHitMakesTheOldestEntryTheNewestSoTheNextOneIsEvicted()
        {
            Type type = typeof(UrlAliasModule).Assembly.GetType("Jallavik.Cms.Cache`2", true).MakeGenericType(typeof(string), typeof(string));
            object cache = Activator.CreateInstance(type, 2, 3600);
            Action<string> add = key => type.GetMethod("Add").Invoke(cache, new object[] { key, "/" + key + ".aspx" });
            Func<string, object> get = key =>
            {
                // Invoke writes TryGetValue's out value back into args[1]; on a miss it stays
                // null.
                var args = new object[] { key, null };
                type.GetMethod("TryGetValue").Invoke(cache, args);
                return args[1];
            };

            add("a");
            add("b");
            Assert.Equal("/a.aspx", get("a"));
            add("c");
            // Reading a made b the oldest, so adding c evicted b.
            Assert.Null(get("b"));
            Assert.Equal("/a.aspx", get("a"));

            // The read just above made a newer than c, so d evicts c, leaving a and d.
            add("d");
            Assert.Equal("/d.aspx", get("d"));
            Assert.Equal(2, type.GetProperty("Count").GetValue(cache));
        }
    }
}

/*
 * Checks the cache of Context in two ways: invalidating a segment removes only the entries that
 * were put under it, and a value is stored and read back as a copy, so changing the original list
 * after Put, or a list returned by Get, leaves the cached value as it was.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace Jallavik.Cms.Tests
{
    /// <summary>
    /// Belonging to the ObjectFactory collection runs its fixture first and keeps these tests from
    /// running in parallel with the collection's other tests.
    /// </summary>
    [Collection("ObjectFactory")]
    public class CacheTests
    {
        [Fact]
        public void InvalidatingASegmentDropsWhatWasPutWithItAndNothingElse()
        {
            Context.Cache.CreateCacheSegment("tests:folder:7");
            Context.Cache.Put("tests:folder:7:content", new List<string> { "a" }, new[] { "tests:folder:7" });
            Context.Cache.Put("tests:folder:8:content", new List<string> { "b" }, new[] { "tests:folder:8" });

            Context.Cache.Invalidate("tests:folder:7");

            Assert.Null(Context.Cache.Get("tests:folder:7:content"));
            Assert.Equal(new List<string> { "b" }, Context.Cache.Get("tests:folder:8:content"));
        }

        [Fact]
        public void CachedValuesComeBackAsCopies()
        {
            var list = new List<string> { "a" };
            Context.Cache.Put("tests:copies", list, (string[])null);
            list.Add("changed after caching");

            var first = (List<string>)Context.Cache.Get("tests:copies");
            first.Add("changed by a reader");

            Assert.Equal(new List<string> { "a" }, Context.Cache.Get("tests:copies"));
        }
    }
}

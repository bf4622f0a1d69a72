/*
 * Converts a Solr facet result, a map from bucket key to document count, into typed facets for
 * decimal, integer, date and string refinement specifications. Without thresholds, each key that
 * parses as the target type becomes a single-value bucket, and its refinement filter query comes
 * from SolrFormatter.GetFilterQuery; keys that fail to parse are dropped. With thresholds, the
 * range filter query for each threshold is rebuilt with the same formatter and used as the lookup
 * key. Buckets therefore appear only where the facet data holds exactly that string, and they
 * follow threshold order.
 */
using Jallavik.Cms.Search.Contracts;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies.SolrQueryService;
using System;
using System.Globalization;

namespace Jallavik.Cms.Search.Solr
{
    public class SolrFacetTransformer
    {
        public static DecimalFacet Get(DecimalRefinementSpecification spec, SolrFacet facet)
        {
            var result = new DecimalFacet(spec.Property);

            if (null == spec.Thresholds || spec.Thresholds.Count == 0)
            {
                foreach (string key in facet.Data.Keys)
                {
                    double keyLocalAsDouble;
                    // Parsing uses the invariant culture, so a key such as "1.5" is read the same
                    // way regardless of the server's culture.
                    var parseSucceeded = double.TryParse(key, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out keyLocalAsDouble);
                    if (parseSucceeded)
                    {
                        var bucket = new BoundedFacetBucket<double>(CreateValue(keyLocalAsDouble, keyLocalAsDouble), (long)facet.Data[key]);
                        bucket.Refinement = new Refinement(spec.Property, SolrFormatter.GetFilterQuery(spec.Property, keyLocalAsDouble));
                        result.Buckets.Add(bucket);
                    }
                }
            }
            else
            {
                // The lookup works only if the facet request used the same GetFilterQuery text as
                // its keys. A threshold whose text is absent yields no bucket, not a zero-count
                // bucket.
                foreach (BoundedValue<double> value in spec.Thresholds)
                {
                    string key = SolrFormatter.GetFilterQuery(spec.Property, value.LowerBound, value.UpperBound);

                    if (facet.Data.ContainsKey(key))
                    {
                        var bucket = new BoundedFacetBucket<double>(value, (long)facet.Data[key]);
                        bucket.Refinement = new Refinement(spec.Property, key);
                        result.Buckets.Add(bucket);
                    }
                }
            }

            return result;
        }

        public static IntegerFacet Get(IntegerRefinementSpecification spec, SolrFacet facet)
        {
            var result = new IntegerFacet(spec.Property);

            if (null == spec.Thresholds || spec.Thresholds.Count == 0)
            {
                foreach (string key in facet.Data.Keys)
                {
                    long lKey;
                    // long.TryParse without a culture argument uses the current culture. Keys such
                    // as 1.5 fail to parse and are skipped.
                    var convert = long.TryParse(key, out lKey);

                    if (convert)
                    {
                        var bucket = new BoundedFacetBucket<long>(CreateValue((long)lKey, (long)lKey), (long)facet.Data[key]);
                        bucket.Refinement = new Refinement(spec.Property, SolrFormatter.GetFilterQuery(spec.Property, (long)lKey));
                        result.Buckets.Add(bucket);
                    }
                }
            }
            else
            {
                foreach (BoundedValue<long> value in spec.Thresholds)
                {
                    string key = SolrFormatter.GetFilterQuery(spec.Property, value.LowerBound, value.UpperBound);

                    if (facet.Data.ContainsKey(key))
                    {
                        var bucket = new BoundedFacetBucket<long>(value, (long)facet.Data[key]);
                        bucket.Refinement = new Refinement(spec.Property, key);
                        result.Buckets.Add(bucket);
                    }
                }
            }

            return result;
        }

        public static DateFacet Get(DateRefinementSpecification spec, SolrFacet facet)
        {
            var result = new DateFacet(spec.Property);

            if (null == spec.Thresholds || spec.Thresholds.Count == 0)
            {
                foreach (string key in facet.Data.Keys)
                {
                    DateTime dKey;
                    // DateTime.TryParse uses the current culture. Parsed dates pass through
                    // ToLocalTime, which returns them unchanged, before the bucket and its filter
                    // query are built.
                    var convert = DateTime.TryParse(key, out dKey);

                    if (convert)
                    {
                        dKey = ToLocalTime(dKey);
                        var bucket = new BoundedFacetBucket<DateTime>(CreateValue<DateTime>(dKey, dKey), (long)facet.Data[key]);
                        bucket.Refinement = new Refinement(spec.Property, SolrFormatter.GetFilterQuery(spec.Property, dKey));
                        result.Buckets.Add(bucket);
                    }
                }
            }
            else
            {
                foreach (BoundedValue<DateTime> value in spec.Thresholds)
                {
                    string key = SolrFormatter.GetFilterQuery(spec.Property, value.LowerBound, value.UpperBound);

                    if (facet.Data.ContainsKey(key))
                    {
                        var bucket = new BoundedFacetBucket<DateTime>(value, (long)facet.Data[key]);
                        bucket.Refinement = new Refinement(spec.Property, key);
                        result.Buckets.Add(bucket);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Every key becomes a bucket, with no parsing and no threshold handling.
        /// </summary>
        public static StringFacet Get(StringRefinementSpecification spec, SolrFacet facet)
        {
            var result = new StringFacet(spec.Property);

            foreach(string key in facet.Data.Keys)
            {
                var bucket = new UniqueFacetBucket<string>(key, (long)facet.Data[key]);
                bucket.Refinement = new Refinement(spec.Property, SolrFormatter.GetFilterQuery(spec.Property, key));
                result.Buckets.Add(bucket);
            }

            return result;
        }

        /// <summary>
        /// Passes the upper bound first to the BoundedValue constructor. Every caller here passes
        /// the same value for both bounds, which gives a single-point range.
        /// </summary>
        private static BoundedValue<T> CreateValue<T>(T lowerBound, T upperBound)
        {
            return new BoundedValue<T>(upperBound, lowerBound);
        }
        /// <summary>
        /// Returns its argument as it is, so date buckets keep the value exactly as
        /// DateTime.TryParse produced it.
        /// </summary>
        private static DateTime ToLocalTime(DateTime value)
        {
            return value;
        }
    }
}

/*
 * Converts facet results from the query service proxy, EWFacet objects holding EWFacetBucket
 * lists, into typed Facet objects over property expressions. A static table maps each value type
 * to a transformer. Each transformer creates the matching property expression and converts every
 * bucket through MapEWFacetBucketToFacetBucket, which parses the bucket's interval strings into
 * bounds and attaches a Refinement. GetFacets drives the process for an array and skips empty
 * entries. GetFacetForValueType picks the transformer from the first bucket's value type and falls
 * back to the string transformer.
 */
namespace Jallavik.Cms.Search
{
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.Proxies.QueryService;
    using global::Jallavik.Cms.Search.Proxies.QueryService;

    /// <summary>
    /// The faceted results helper.
    /// </summary>
    internal static class FacetedResultsHelper
    {
        /// <summary>
        /// The facet transformer.
        /// </summary>
        /// <param name="facet">
        /// The facet.
        /// </param>
        /// <returns>
        /// The <see cref="Facet"/>.
        /// </returns>
        internal delegate Facet<PropertyExpression> FacetTransformer(EWFacet facet);

        /// <summary>
        /// The mapper.
        /// </summary>
        private static readonly Dictionary<EWValueType, FacetTransformer> mapper;

        /// <summary>
        /// Initializes static members of the <see cref="FacetedResultsHelper"/> class.
        /// </summary>
        static FacetedResultsHelper()
        {
            // Filled once in the static constructor and only read afterwards. Date reuses the
            // Timestamp delegate, so both produce a DateFacet.
            mapper = new Dictionary<EWValueType, FacetTransformer>();
            mapper.Add(
                EWValueType.Str,
                (EWFacet facet) =>
                    {
                        StringPropertyExpression property = PropertyExpression.CreateStringProperty(facet.Name);

                        // Each bucket is converted according to its own ValType. If that produces
                        // a different bucket class than this facet expects, as returns null. For
                        // example, an Int bucket in a facet whose first bucket is Str becomes a
                        // null entry in this list.
                        List<UniqueFacetBucket<string>> buckets =
                            facet.BucketList.Select(bucket => MapEWFacetBucketToFacetBucket(bucket, property) as UniqueFacetBucket<string>).
                                ToList();

                        return new StringFacet(property, buckets);
                    });
            mapper.Add(
                EWValueType.Int,
                (EWFacet facet) =>
                    {
                        IntegerPropertyExpression property = PropertyExpression.CreateIntegerProperty(facet.Name);

                        List<BoundedFacetBucket<long>> buckets =
                            facet.BucketList.Select(bucket => MapEWFacetBucketToFacetBucket(bucket, property) as BoundedFacetBucket<long>).
                                ToList();

                        return new IntegerFacet(property, buckets);
                    });
            mapper.Add(
                EWValueType.Dec,
                (EWFacet facet) =>
                {
                    DecimalPropertyExpression property = PropertyExpression.CreateDecimalProperty(facet.Name);

                    List<BoundedFacetBucket<double>> buckets =
                        facet.BucketList.Select(bucket => MapEWFacetBucketToFacetBucket(bucket, property) as BoundedFacetBucket<double>).
                            ToList();

                    return new DecimalFacet(property, buckets);
                });
            mapper.Add(
                EWValueType.Timestamp,
                (EWFacet facet) =>
                    {
                        DatePropertyExpression property = PropertyExpression.CreateDateProperty(facet.Name);

                        List<BoundedFacetBucket<System.DateTime>> buckets =
                            facet.BucketList.Select(bucket => MapEWFacetBucketToFacetBucket(bucket, property) as BoundedFacetBucket<System.DateTime>).
                                ToList();

                        return new DateFacet(property, buckets);
                    });
            mapper.Add(EWValueType.Date, mapper[EWValueType.Timestamp]);
        }

        /// <summary>
        /// The get facets.
        /// </summary>
        /// <param name="facets">
        /// The facets.
        /// </param>
        /// <returns>
        /// The <see cref="ICollection"/>.
        /// </returns>
        internal static ICollection<Facet<PropertyExpression>> GetFacets(EWFacet[] facets)
        {
            // FacetComparer.Default decides which facets count as duplicates. A facet the comparer
            // matches to one already added is not added again.
            ICollection<Facet<PropertyExpression>> fcl = new HashSet<Facet<PropertyExpression>>(FacetComparer.Default);

            if (facets == null || facets.Length == 0)
                return fcl;

            foreach (var f in facets)
            {
                // Null entries and facets with no buckets are skipped instead of producing empty
                // facets.
                if (f == null || f.BucketList == null || f.BucketList.Length == 0)
                    continue;

                fcl.Add(GetFacetForValueType(f));
            }

            return fcl;
        }

        /// <summary>
        /// The get facet for value type.
        /// </summary>
        /// <param name="facet">
        /// The facet.
        /// </param>
        /// <returns>
        /// The <see cref="Facet"/>.
        /// </returns>
        internal static Facet<PropertyExpression> GetFacetForValueType(EWFacet facet)
        {
            // Returns null when the name is blank or there are no buckets, because the property
            // expression needs the name and the value type is read from the first bucket.
            if (facet == null || facet.BucketList == null || string.IsNullOrWhiteSpace(facet.Name) || facet.BucketList.Length < 1)
                return null;

            FacetTransformer ft = null;
            // Only the first bucket decides the facet type. A value type that is not in the table
            // is handled by the string transformer.
            if (mapper.TryGetValue(facet.BucketList[0].ValType, out ft))
            {
                return ft(facet);
            }

            return mapper[EWValueType.Str](facet);
        }

        /// <summary>
        /// The map EW facet bucket to facet bucket.
        /// </summary>
        /// <param name="ewFacetBucket">
        /// The ew facet bucket.
        /// </param>
        /// <param name="property">
        /// </param>
        /// <returns>
        /// The <see cref="FacetBucket"/>.
        /// </returns>
        internal static FacetBucket MapEWFacetBucketToFacetBucket(EWFacetBucket ewFacetBucket, PropertyExpression property)
        {
            FacetBucket bucket = null;

            // An interval that cannot be parsed becomes the widest value of its type, which leaves
            // the bucket open on that side.
            switch (ewFacetBucket.ValType)
            {
                case EWValueType.Int:
                    long upperInt, lowerInt;

                    // Example: UpperInterval "abc" and LowerInterval "10" give
                    // BoundedValue(long.MaxValue, 10). BoundedValue takes the upper bound first.
                    if (!long.TryParse(ewFacetBucket.UpperInterval, out upperInt))
                        upperInt = long.MaxValue;

                    if (!long.TryParse(ewFacetBucket.LowerInterval, out lowerInt))
                        lowerInt = long.MinValue;

                    bucket = new BoundedFacetBucket<long>(
                        new BoundedValue<long>(upperInt, lowerInt),
                        (long)ewFacetBucket.ItemCount);
                    break;
                case EWValueType.Dec:
                    double upperDbl, lowerDbl;

                    if (!double.TryParse(ewFacetBucket.UpperInterval, out upperDbl))
                        upperDbl = double.MaxValue;

                    // A lower bound at or below this threshold is set to double.MinValue, the same
                    // open-ended value that an unparseable lower bound gets.
                    if (!double.TryParse(ewFacetBucket.LowerInterval, out lowerDbl) || lowerDbl <= -922337203685E3d) //SOLR Doesn't set upper and lower intervals for numbers precisely by INT64.MaxValue for some reason. 
                        lowerDbl = double.MinValue;

                    bucket = new BoundedFacetBucket<double>(
                        new BoundedValue<double>(upperDbl, lowerDbl),
                        (long)ewFacetBucket.ItemCount);
                    break;
                case EWValueType.Timestamp:
                    System.DateTime upperTimestamp = System.DateTime.MaxValue;
                    System.DateTime lowerTimestamp = System.DateTime.MinValue;

                    long upperTimestampTicks = 0, lowerTimestampTicks = 0;
                    
                    // The interval strings are read as Windows file times. DateTime.FromFileTime
                    // throws for negative values or values past DateTime.MaxValue, and it returns
                    // local time. A value that fails the check keeps the MaxValue default.
                    if (long.TryParse(ewFacetBucket.UpperInterval, out upperTimestampTicks) && upperTimestampTicks < 2650467743999999999)
                        upperTimestamp = System.DateTime.FromFileTime(upperTimestampTicks);

                    // A lower bound of zero or less, or one that does not parse, stays
                    // DateTime.MinValue.
                    if (long.TryParse(ewFacetBucket.LowerInterval, out lowerTimestampTicks) && lowerTimestampTicks > 0)
                        lowerTimestamp = System.DateTime.FromFileTime(lowerTimestampTicks);

                    bucket = new BoundedFacetBucket<System.DateTime>(
                        new BoundedValue<System.DateTime>(upperTimestamp, lowerTimestamp),
                        (long)ewFacetBucket.ItemCount);
                    break;
                // Converted exactly as in the Timestamp case, with the same bounds checks.
                case EWValueType.Date:
                    System.DateTime upperDate = System.DateTime.MaxValue;
                    System.DateTime lowerDate = System.DateTime.MinValue;

                    long upperTicks = 0, lowerTicks = 0;
                   
                    // Ensure to build a valid DateTime
                    if (long.TryParse(ewFacetBucket.UpperInterval, out upperTicks) && upperTicks < 2650467743999999999)
                        upperDate = System.DateTime.FromFileTime(upperTicks);

                    // Ensure to build a valid DateTime
                    if (long.TryParse(ewFacetBucket.LowerInterval, out lowerTicks) && lowerTicks > 0)
                        lowerDate = System.DateTime.FromFileTime(lowerTicks);

                    bucket = new BoundedFacetBucket<System.DateTime>(
                        new BoundedValue<System.DateTime>(upperDate, lowerDate),
                        (long)ewFacetBucket.ItemCount);
                    break;
                case EWValueType.Str:
                default:
                    // The string type and any other unlisted type use LowerInterval as the
                    // bucket's single value and ignore UpperInterval.
                    bucket = new UniqueFacetBucket<string>(ewFacetBucket.LowerInterval, (long)ewFacetBucket.ItemCount);
                    break;
            }

            // Every bucket, whichever branch built it, gets a Refinement that pairs the facet's
            // property with the bucket's service ID.
            bucket.Refinement = new Refinement(property, ewFacetBucket.ID);
            return bucket;
        }
    }
}

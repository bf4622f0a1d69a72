using Jallavik.Cms.Search.Expressions;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Holds individual facet classification results, which in turns contains a list of result buckets. The buckets contain the actual text
    /// of the matching fact and a count of how many documents in the search results context matched that result. Note that None numbers facet
    /// counts are not counts of documents, but of instances of that particular facet value, as follows:
    /// 
    /// SearchResultsResponse.NumMatches - the total number of documents that matched the query.
    /// StringFacet.Buckets.Count - the count of the facet data instances for that document.
    /// 
    /// The StringFacet.Buckets.Count is NOT the sum total of facet data instances found within the context of documents stored across all 
    /// of the search results.
    /// </summary>
    [Serializable]
    [DataContract]
    public class StringFacet : Facet<PropertyExpression>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="StringFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public StringFacet(StringPropertyExpression property)
            : base(property)
        {
            // Buckets starts empty rather than null when none are supplied.
            Buckets = new List<UniqueFacetBucket<string>>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public StringFacet(StringPropertyExpression property, ICollection<UniqueFacetBucket<string>> buckets)
            : base(property)
        {
            // The supplied bucket collection is stored as given, including null.
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public StringFacet(StringMultiValuePropertyExpression property)
            : base(property)
        {
            Buckets = new List<UniqueFacetBucket<string>>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public StringFacet(StringMultiValuePropertyExpression property, ICollection<UniqueFacetBucket<string>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public StringFacet(PropertyExpression property)
            : base(property)
        {
            Buckets = new List<UniqueFacetBucket<string>>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StringFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public StringFacet(PropertyExpression property, ICollection<UniqueFacetBucket<string>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Gets the buckets containing results of the classification of this facet.
        /// </summary>
        [DataMember]
        public ICollection<UniqueFacetBucket<string>> Buckets { get; set; }
    }

    /// <summary>
    /// Describes a decimal facet.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DecimalFacet : Facet<PropertyExpression>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public DecimalFacet(DecimalPropertyExpression property)
            : this(property, new List<BoundedFacetBucket<double>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public DecimalFacet(DecimalPropertyExpression property, ICollection<BoundedFacetBucket<double>> buckets)
            : base(property)
        {
            // The collection is stored by reference; callers that keep it can still change the
            // facet's buckets.
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public DecimalFacet(DecimalMultiValuePropertyExpression property)
            : this(property, new List<BoundedFacetBucket<double>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public DecimalFacet(DecimalMultiValuePropertyExpression property, ICollection<BoundedFacetBucket<double>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public DecimalFacet(PropertyExpression property)
            : this(property, new List<BoundedFacetBucket<double>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public DecimalFacet(PropertyExpression property, ICollection<BoundedFacetBucket<double>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Gets or sets the buckets.
        /// </summary>
        /// <value>
        /// The buckets.
        /// </value>
        [DataMember]
        public ICollection<BoundedFacetBucket<double>> Buckets { get; set; }
    }

    /// <summary>
    /// Describes a date facet.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DateFacet : Facet<PropertyExpression>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DateFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public DateFacet(DatePropertyExpression property)
            : this(property, new List<BoundedFacetBucket<DateTime>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public DateFacet(DatePropertyExpression property, ICollection<BoundedFacetBucket<DateTime>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public DateFacet(DateMultiValuePropertyExpression property)
            : this(property, new List<BoundedFacetBucket<DateTime>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public DateFacet(DateMultiValuePropertyExpression property, ICollection<BoundedFacetBucket<DateTime>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public DateFacet(PropertyExpression property)
            : base(property)
        {
            // Assigns an empty list directly instead of chaining, with the same effect as the
            // other overloads.
            Buckets = new List<BoundedFacetBucket<DateTime>>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DateFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public DateFacet(PropertyExpression property, ICollection<BoundedFacetBucket<DateTime>> buckets)
            : base(property)
        {
            // A null bucket collection is accepted and stored as null.
            Buckets = buckets;
        }

        /// <summary>
        /// Gets or sets the buckets.
        /// </summary>
        /// <value>
        /// The buckets.
        /// </value>
        [DataMember]
        public ICollection<BoundedFacetBucket<DateTime>> Buckets { get; set; }
    }

    /// <summary>
    /// Describes a facet.
    /// </summary>
    /// <typeparam name="T">Derived from PropertyExpression class.</typeparam>
    [Serializable]
    [DataContract]
    public abstract class Facet<T> where T : PropertyExpression
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Facet{T}"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public Facet(T property)
        {
            // The property is stored without a null check, so a facet may have a null Property.
            Property = property;
        }

        /// <summary>
        /// Gets or sets the PropertyExpression for this facet.
        /// </summary>
        /// <value>
        /// The property.
        /// </value>
        [DataMember]
        public T Property { get; protected set; }
    }

    /// <summary>
    /// Compares <see cref="Facet{T}"/> objects.
    /// </summary>
    public class FacetComparer : IEqualityComparer<Facet<PropertyExpression>>
    {
        /// <summary>
        /// Gets the default comparer singleton instance.
        /// </summary>
        /// <value>
        /// The default.
        /// </value>
        public static FacetComparer Default
        {
            get { return comparer; }
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="lhs">The left hand side object.</param>
        /// <param name="rhs">The right hand side object.</param>
        /// <returns>
        ///   <c>true</c> if the specified objects are equal; otherwise, <c>false</c>.
        /// </returns>
        public bool Equals(Facet<PropertyExpression> lhs, Facet<PropertyExpression> rhs)
        {
            // A null facet never equals anything, including another null.
            if (lhs == null || rhs == null)
            {
                return false;
            }

            // Facets are equal when their properties match, regardless of type or buckets; a
            // string facet and an integer facet on an equal property compare equal.
            return PropertyExpressionComparer.Default.Equals(lhs.Property, rhs.Property);
        }

        /// <summary>
        /// Gets the hash code of the specified <see cref="PropertyExpression"/> object.
        /// </summary>
        /// <param name="f">The <see cref="Facet{T}"/> object.</param>
        /// <returns>A hash code.</returns>
        public int GetHashCode(Facet<PropertyExpression> f)
        {
            if( f == null )
            {
                return 0;
            }
            // Hashes only the property so it stays consistent with Equals.
            return PropertyExpressionComparer.Default.GetHashCode(f.Property);
        }

        /// <summary>
        /// The singleton instance of the equality comparer.
        /// </summary>
        private static readonly FacetComparer comparer = new FacetComparer();
    }

    /// <summary>
    /// Holds a facet bucket.
    /// </summary>
    [Serializable]
    [DataContract]
    public abstract class FacetBucket
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FacetBucket"/> class.
        /// </summary>
        /// <param name="count">The count.</param>
        public FacetBucket(long count)
        {
            // Count is stored as given; the constructor does not reject negative values.
            Count = count;
        }

        /// <summary>
        /// Gets or sets the number of documents that matched this result.
        /// </summary>
        /// <value>
        /// The count.
        /// </value>
        [DataMember]
        public long Count { get; set; }

        /// <summary>
        /// Gets or sets the refinement.
        /// </summary>
        /// <value>
        /// The refinement.
        /// </value>
        [DataMember]
        public Refinement Refinement { get; set; }
    }

    /// <summary>
    /// Holds a facet bucket that contains bounded values.
    /// </summary>
    /// <typeparam name="T">The type of the bucket's value.</typeparam>
    [Serializable]
    [DataContract]
    public class BoundedFacetBucket<T> : FacetBucket
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BoundedFacetBucket{T}"/> class.
        /// </summary>
        /// <param name="value">The bucket's bounded value.</param>
        /// <param name="count">The count of the number of documents that matched this result.</param>
        public BoundedFacetBucket(BoundedValue<T> value, long count)
            : base(count)
        {
            // Value holds the bounds of the bucket; the count comes from the base class.
            Value = value;
        }

        /// <summary>
        /// Gets or sets the bucket's text.
        /// </summary>
        /// <value>
        /// The value.
        /// </value>
        [DataMember]
        public BoundedValue<T> Value { get; set; }
    }

    /// <summary>
    /// Describes a integer facet.
    /// </summary>
    [Serializable]
    [DataContract]
    public class IntegerFacet : Facet<PropertyExpression>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public IntegerFacet(IntegerPropertyExpression property)
            : base(property)
        {
            // Buckets starts empty when none are supplied.
            Buckets = new List<BoundedFacetBucket<long>>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public IntegerFacet(IntegerPropertyExpression property, ICollection<BoundedFacetBucket<long>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public IntegerFacet(IntegerMultiValuePropertyExpression property)
            : base(property)
        {
            Buckets = new List<BoundedFacetBucket<long>>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public IntegerFacet(IntegerMultiValuePropertyExpression property, ICollection<BoundedFacetBucket<long>> buckets)
            : base(property)
        {
            Buckets = buckets;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        public IntegerFacet(PropertyExpression property)
            : base(property)
        {
            // Assigns an empty list so Buckets is not null on this overload.
            Buckets = new List<BoundedFacetBucket<long>>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegerFacet"/> class.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <param name="buckets">The buckets.</param>
        public IntegerFacet(PropertyExpression property, ICollection<BoundedFacetBucket<long>> buckets)
            : base(property)
        {
            // The collection is stored as given, including null.
            Buckets = buckets;
        }

        /// <summary>
        /// Gets or sets the buckets.
        /// </summary>
        /// <value>
        /// The buckets.
        /// </value>
        [DataMember]
        public ICollection<BoundedFacetBucket<long>> Buckets { get; set; }
    }
}

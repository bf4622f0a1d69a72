using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// A bounded value.
    /// </summary>
    /// <typeparam name="U">The data type.</typeparam>
    [Serializable, DataContract]
    public class BoundedValue<U>
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="upperBound">
        /// The upper bound of the value.
        /// </param>
        public BoundedValue(U upperBound)
        {
            // Only the upper bound is set here, so LowerBound keeps default(U), for example 0 for
            // int or null for a reference type.
            UpperBound = upperBound;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="upperBound">
        /// The upperbound of the value.
        /// </param>
        /// <param name="lowerBound">
        /// The lowerbound of the value.
        /// </param>
        public BoundedValue(U upperBound, U lowerBound)
        {
            UpperBound = upperBound;
            // Note the order: the upper bound is the first argument and the lower bound the
            // second. The bounds are not checked against each other.
            LowerBound = lowerBound;
        }

        /// <summary>
        /// The upper bound of the value.
        /// </summary>
        [DataMember]
        public U UpperBound { get; set; }

        /// <summary>
        /// The lower bound of the value.
        /// </summary>
        [DataMember]
        public U LowerBound { get; set; }
    }
}

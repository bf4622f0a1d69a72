using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// An Jallavik top-level stored collection type.
    /// </summary>
    [Serializable]
    public class CollectionIdentifier: IEquatable<CollectionIdentifier>
    {
        /// <summary>
        /// The Jallavik collection ID.
        /// </summary>
        public long CollectionID { get; set; }
        /// <summary>
        /// The Jallavik collection Language ID.
        /// </summary>
        public int? LanguageID { get; set; }
        /// <summary>
        /// Evaluates if this <see cref="CollectionIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="CollectionIdentifier"/>.</param>
        /// <returns>True if the CollectionID and LanguageID of each <see cref="CollectionIdentifier"/> match.</returns>
        public bool Equals(CollectionIdentifier other)
        {
            // other is dereferenced without a null check, so Equals(null) throws
            // NullReferenceException. Two null LanguageIDs count as equal, and null never equals a
            // value.
            return this.CollectionID == other.CollectionID
                && this.LanguageID == other.LanguageID;
        }
        /// <summary>
        /// Gets the <see cref="CollectionIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="CollectionIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // A null LanguageID hashes to 0, so this matches Equals. Because XOR is symmetric, a
            // collection and a language with swapped numbers, such as (5, 7) and (7, 5), hash
            // alike but are not equal.
            return this.LanguageID.GetHashCode() ^ this.CollectionID.GetHashCode();
        }
    }
}

using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// An Jallavik top-level stored taxonomy type.
    /// </summary>
    [Serializable]
    public class TaxonomyIdentifier: IEquatable<TaxonomyIdentifier>
    {
        /// <summary>
        /// The Jallavik taxonomy ID.
        /// </summary>
        public long TaxonomyID { get; set; }
        /// <summary>
        /// The Jallavik taxonomy Language ID.
        /// </summary>
        public int? LanguageID { get; set; }
        /// <summary>
        /// Evaluates if this <see cref="TaxonomyIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="TaxonomyIdentifier"/>.</param>
        /// <returns>True if the TaxonomyID and LanguageID of each <see cref="TaxonomyIdentifier"/> match.</returns>
        public bool Equals(TaxonomyIdentifier other)
        {
            // Both the taxonomy ID and the nullable language must match, and null language only
            // equals null. A null other throws NullReferenceException.
            return this.TaxonomyID == other.TaxonomyID 
                && this.LanguageID == other.LanguageID;
        }
        /// <summary>
        /// Gets the <see cref="TaxonomyIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="TaxonomyIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // Null LanguageID hashes to 0, so an all-languages entry hashes as TaxonomyID alone.
            // XOR collisions are possible but harmless.
            return this.LanguageID.GetHashCode() ^ this.TaxonomyID.GetHashCode();
        }
    }
}

using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// Represents an Jallavik content dependency used by a package to include serializations of content elements.
    /// </summary>
    [Serializable]
    public class ContentDataIdentifier : IEquatable<ContentDataIdentifier>
    {
        /// <summary>
        /// Content ID
        /// </summary>
        public long ContentID { get; set; }
        /// <summary>
        /// Content Language ID
        /// </summary>
        public int LanguageID { get; set; }

        /// <summary>
        /// Evaluates if this <see cref="ContentDataIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="ContentDataIdentifier"/>.</param>
        /// <returns>True if the ContentID and LanguageID of each <see cref="ContentDataIdentifier"/> match.</returns>
        public bool Equals(ContentDataIdentifier other)
        {
            // Both ContentID and LanguageID must match, so one content item in two languages gives
            // two distinct dependencies. A null other throws here.
            return this.ContentID == other.ContentID
                && this.LanguageID == other.LanguageID;
        }
        /// <summary>
        /// Gets the <see cref="ContentDataIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="ContentDataIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // The long hash folds the high and low 32 bits of ContentID. XOR with the language
            // hash means different pairs can collide, which is allowed because Equals decides.
            return this.ContentID.GetHashCode() ^ this.LanguageID.GetHashCode();
        }
    }
}

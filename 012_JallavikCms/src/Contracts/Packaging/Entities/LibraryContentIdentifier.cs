using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// An Jallavik Library (stored asset on the website/CMS) entry identifier.
    /// </summary>
    [Serializable]
    public class LibraryContentIdentifier : ContentDataIdentifier, IEquatable<LibraryContentIdentifier>
    {
        /// <summary>
        /// The type <see cref="LibraryFolderType"/> of Jallavik Library.
        /// </summary>
        public LibraryFolderType LibraryType { get; set; }
        /// <summary>
        /// Evaluates if this <see cref="LibraryContentIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="LibraryContentIdentifier"/>.</param>
        /// <returns>True if the ContentID, LanguageID and LibraryType of each <see cref="LibraryContentIdentifier"/> match.</returns>
        public bool Equals(LibraryContentIdentifier other)
        {
            // base.Equals compares ContentID and LanguageID, then LibraryType must also match.
            // Through a ContentDataIdentifier reference, the base overload runs and ignores
            // LibraryType.
            return base.Equals(other)
                && this.LibraryType == other.LibraryType;
        }
        /// <summary>
        /// Gets the <see cref="LibraryContentIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="LibraryContentIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // Adds LibraryType to the base hash. Items that are equal under this Equals always
            // share a hash. Items equal only under the base Equals may not.
            return base.GetHashCode() ^ this.LibraryType.GetHashCode();
        }
    }
}

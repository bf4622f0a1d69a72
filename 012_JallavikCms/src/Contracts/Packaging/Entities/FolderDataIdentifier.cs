using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// An Jallavik folder used to denote container structure for assets and/or content blocks.
    /// </summary>
    [Serializable]
    public class FolderDataIdentifier : IEquatable<FolderDataIdentifier>
    {
        /// <summary>
        /// The Folder ID
        /// </summary>
        public long ID { get; set; }

        /// <summary>
        /// Evaluates if this <see cref="FolderDataIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="FolderDataIdentifier"/>.</param>
        /// <returns>True if the ID of each <see cref="FolderDataIdentifier"/> match.</returns>
        public bool Equals(FolderDataIdentifier other)
        {
            // Folders are identified by ID alone, with no language component. Passing null throws
            // NullReferenceException.
            return this.ID == other.ID;
        }
        /// <summary>
        /// Gets the <see cref="FolderDataIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="FolderDataIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // The hash uses only ID, the one field Equals compares, so equal folders always hash
            // alike.
            return this.ID.GetHashCode();
        }
    }
}

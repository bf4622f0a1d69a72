using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// An Jallavik package record.
    /// </summary>
    [Serializable]
    public class PackageDataIdentifier : IEquatable<PackageDataIdentifier>
    {
        /// <summary>
        /// The unique package identifier.
        /// </summary>
        public Guid PackageID { get; set; }

        /// <summary>
        /// Evaluates if this <see cref="PackageDataIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="PackageDataIdentifier"/>.</param>
        /// <returns>True if the PackageID of each <see cref="PackageDataIdentifier"/> match.</returns>
        public bool Equals(PackageDataIdentifier other)
        {
            // Packages are identified only by the Guid. Two identifiers holding Guid.Empty are
            // equal.
            return this.PackageID == other.PackageID;
        }
        /// <summary>
        /// Gets the <see cref="PackageDataIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="PackageDataIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // Guid.GetHashCode is consistent with Guid equality, so this agrees with Equals.
            return this.PackageID.GetHashCode();
        }
    }
}

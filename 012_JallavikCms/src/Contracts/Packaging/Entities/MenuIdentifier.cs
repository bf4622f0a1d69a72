using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// An Jallavik top-level navigation object.
    /// </summary>
    [Serializable]
    public class MenuIdentifier: IEquatable<MenuIdentifier>
    {
        /// <summary>
        /// Menu ID
        /// </summary>
        public long MenuID { get; set; }
        /// <summary>
        /// Menu Language ID
        /// </summary>
        public int? LanguageID { get; set; }
        /// <summary>
        /// Evaluates if this <see cref="MenuIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="MenuIdentifier"/>.</param>
        /// <returns>True if the MenuID and LanguageID of each <see cref="MenuIdentifier"/> match.</returns>
        public bool Equals(MenuIdentifier other)
        {
            // Menus compare by MenuID and nullable LanguageID, and null only equals null. A null
            // other throws.
            return this.MenuID == other.MenuID 
                && this.LanguageID == other.LanguageID;
        }
        /// <summary>
        /// Gets the <see cref="MenuIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="MenuIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // The operand order differs from Equals, but XOR is commutative, so the result is the
            // same. A null LanguageID contributes 0.
            return this.LanguageID.GetHashCode() ^ this.MenuID.GetHashCode();
        }
    }
}

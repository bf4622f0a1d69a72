using System;

namespace Jallavik.Cms.Contracts.Packaging.Entities
{
    /// <summary>
    /// An Jallavik top-level web form template type.
    /// </summary>
    [Serializable]
    public class TemplateFileIdentifier: IEquatable<TemplateFileIdentifier>
    {
        /// <summary>
        /// Template File Path
        /// </summary>
        public string FilePath { get; set; }

        /// <summary>
        /// Evaluates if this <see cref="TemplateFileIdentifier"/> is equivilent to another.
        /// </summary>
        /// <param name="other">The other <see cref="TemplateFileIdentifier"/>.</param>
        /// <returns>True if the FilePath of each <see cref="TemplateFileIdentifier"/> match.</returns>
        public bool Equals(TemplateFileIdentifier other)
        {
            // String == is ordinal and case-sensitive, so paths differing only in case or slash
            // direction are distinct. Two null paths are equal.
            return this.FilePath == other.FilePath;
        }
        /// <summary>
        /// Gets the <see cref="TemplateFileIdentifier"/> hash code.
        /// </summary>
        /// <returns>A hash code computed from all member <see cref="TemplateFileIdentifier"/> fields.</returns>
        public override int GetHashCode()
        {
            // Unlike Equals, a null FilePath throws here, so a null path cannot be used as a
            // hashed key.
            return this.FilePath.GetHashCode();
        }
    }
}

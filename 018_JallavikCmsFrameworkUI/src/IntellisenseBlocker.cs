namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// A base class that blocks out methods against Intellisense. This stops the unwanted view of methods that are
    /// inherited from object.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class IntellisenseBlocker
    {
        /// <summary>
        /// Determines whether the specified Object instances are considered equal.
        /// </summary>
        /// <param name="objA">The first Object to compare.</param>
        /// <param name="objB">The second Object to compare.</param>
        /// <returns>true if the Object instances are equal; otherwise, false.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new static bool Equals(object objA, object objB)
        {
            // Forwards to Object.Equals, so behaviour is unchanged; the static is redeclared only
            // so it can carry the EditorBrowsable attribute.
            return Object.Equals(objA, objB);
        }

        /// <summary>
        /// Determines whether the specified Object instances are the same instance.
        /// </summary>
        /// <param name="objA">The first object to compare.</param>
        /// <param name="objB">The second object to compare.</param>
        /// <returns>true if the Object instances are equal; otherwise, false.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new static bool ReferenceEquals(Object objA, Object objB)
        {
            // Forwards to Object.ReferenceEquals unchanged; the redeclaration only hides the
            // inherited member from IntelliSense.
            return Object.ReferenceEquals(objA, objB);
        }
    }
}

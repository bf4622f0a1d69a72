namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms.Organization;

    /// <summary>
    /// Menu Base Data Extensions and Methods
    /// </summary>
    public static class MenuBaseDataExtenstionMethods
    {
        /// <summary>
        /// Accept method for visit
        /// </summary>
        /// <param name="menuBaseData"> <see cref="IMenuBaseDataVisitor"/> type </param>
        /// <param name="visitor"> the <see cref="IMenuBaseDataVisitor"/> type </param>
        /// <remarks>NOTE: Any new derived types from IMenuItemData will need to be added here.</remarks>
        public static void Accept(this MenuBaseData menuBaseData, IMenuBaseDataVisitor visitor)
        {
            // A null item is skipped without calling the visitor.
            if (menuBaseData != null)
            {
                // The dynamic cast makes overload resolution happen at run time on the actual
                // derived type, so the most specific Visit overload runs; a type with no matching
                // overload falls back to Visit(MenuBaseData), which does nothing.
                visitor.Visit(menuBaseData as dynamic);
            }
        }
    }
}

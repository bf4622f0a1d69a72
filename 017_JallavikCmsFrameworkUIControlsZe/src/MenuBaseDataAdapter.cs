namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Framework.UI.Tree;

    /// <summary>
    /// Class that will convert a <see cref="MenuBaseData"/> into a IMenuTreeNode
    /// </summary>
    public static class MenuBaseDataAdapter
    {
        /// <summary>
        /// Converts a MenuBaseData into an IMenuTreeNode
        /// </summary>
        /// <param name="targetNode">        Conversion target type </param>
        /// <param name="menuBaseData"> the MenuBaseData object </param>
        /// <returns> IMenuTreeNode <see cref="IMenuTreeNode"/> </returns>
        public static IMenuTreeNode Convert(IMenuTreeNode targetNode, MenuBaseData menuBaseData)
        {
            // The node passed in is filled in place and returned; Id, ParentId and the ancestor id
            // are stored as strings.
            targetNode.Id = menuBaseData.Id.ToString();
            targetNode.ParentId = menuBaseData.ParentId.ToString();
            // RootId is taken from the ancestor id here, but MakeNode in the visitor replaces it
            // afterwards with GetRootId.
            targetNode.RootId = menuBaseData.AncestorId.ToString();
            targetNode.Text = menuBaseData.Text;
            targetNode.Type = menuBaseData.Type.ToString();
            targetNode.Enabled = true;
            // Href is copied as is; the visitor later prefixes the site path for submenus and link
            // items.
            targetNode.NavigateUrl = menuBaseData.Href;
            targetNode.Description = menuBaseData.Description;
            targetNode.ImageOverride = menuBaseData.ImageOverride;
            targetNode.ImagePath = menuBaseData.ImagePath;
            targetNode.Ordinal = menuBaseData.Ordinal;
            targetNode.Target = menuBaseData.Target;

            return targetNode;
        }
    }
}

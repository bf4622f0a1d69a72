namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Defines a Visitor that is responsible for converting CmsBase data implentation object to a TreeData object.
    /// </summary>
    public interface ICmsBaseDataToTreeDataVisitor
    {
        /// <summary>
        /// Fully qualified names are used so the data types are not confused with other types of
        /// the same name.
        /// </summary>
        void Visit(Jallavik.Cms.Organization.MenuBaseData menuBaseData);
        void Visit(Jallavik.Cms.FolderData folderData);
        void Visit(Jallavik.Cms.TaxonomyData taxonomyData);
    }
}

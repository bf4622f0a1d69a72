/*
 * Turns a CMS data object into tree nodes. The Accept extension picks the Visit overload that
 * matches the object's runtime type. Each overload builds a visitor for that type and gives it
 * this instance's Id as a string RootId. It then lets the data object accept that visitor and
 * copies the visitor's Items into Items. A null argument leaves Items as it was.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class CmsBaseDataToTreeDataVisitor : ICmsBaseDataToTreeDataVisitor
    {
        public long Id { get; set; }

        public UI.Tree.TreeNodeCollection Items { get; set; }

        public void Visit(Jallavik.Cms.Organization.MenuBaseData menuBaseData)
        {
            if (menuBaseData != null)
            {
                MenuBaseDataVisitor visitor = new MenuBaseDataVisitor();
                visitor.RootId = Id.ToString();
                menuBaseData.Accept(visitor);

                Items = visitor.Items;
            }
        }

        public void Visit(Jallavik.Cms.FolderData folderData)
        {
            if (folderData != null) {
                FolderDataVisitor visitor = new FolderDataVisitor();
                visitor.RootId = Id.ToString();
                folderData.Accept(visitor);

                Items = visitor.Items;
            }
        }

        public void Visit(TaxonomyData taxonomyData)
        {
            if (taxonomyData != null)
            {
                TaxonomyDataVisitor visitor = new TaxonomyDataVisitor();

                visitor.RootId = Id.ToString();
                // Only the taxonomy visitor is asked to show item counts and taxonomy items.
                visitor.ShowItemCounts = true;
                visitor.ShowTaxonomyItems = true;

                taxonomyData.Accept(visitor);

                Items = visitor.Items;
            }
        }
    }

    public static class CmsBaseDataToTreeDataExtenstionMethods
    {
        public static void Accept(this ICmsDataObject iCmsDataObject, ICmsBaseDataToTreeDataVisitor visitor)
        {
            if (iCmsDataObject != null)
            {
                ((dynamic)visitor).Visit((dynamic)iCmsDataObject);
            }
        }
    }
}

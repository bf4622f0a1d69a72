namespace Jallavik.Cms.Controls
{
    // The member of the design-time CmsExplorer dialog that the commerce controls' editors call.
    public partial class CmsExplorer
    {
        /// <summary>The id of the catalog (folder) that the developer picked.</summary>
        public long GetSelectedCatalog()
        {
            return SelectedNumber();
        }
    }
}

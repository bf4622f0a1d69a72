namespace Jallavik.Cms.Controls
{
    /// <summary>The blog and forum pickers of the community controls' property editors.</summary>
    public partial class CmsExplorer
    {
        /// <summary>The id of the chosen blog (or board).</summary>
        public long GetSelectedBlog()
        {
            return SelectedNumber();
        }
    }
}

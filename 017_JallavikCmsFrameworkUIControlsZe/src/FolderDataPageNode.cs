namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms;

    /// <summary>
    /// The folder data page node.
    /// </summary>
    internal class FolderDataPageNode : FolderData
    {
        /// <summary>
        /// Gets or sets the next page number.
        /// </summary>
        internal int NextPageNumber { get; set; }
    }
}

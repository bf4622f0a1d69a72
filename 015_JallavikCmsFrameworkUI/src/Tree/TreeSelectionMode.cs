namespace Jallavik.Cms.Framework.UI.Tree
{
    /// <summary>
    /// Provides selection mode options for tree data sources.
    /// </summary>
    public enum TreeSelectionMode
    {
        /// <summary>
        /// None is pinned to 0, so a default-initialised field means no selection.
        /// </summary>
        None = 0,
        /// <summary>
        /// The Multi and Single modes apply either to all nodes or only to item nodes.
        /// </summary>
        MultiForAll,
        MultiForItems,
        SingleForAll,
        SingleForItems
    }
}

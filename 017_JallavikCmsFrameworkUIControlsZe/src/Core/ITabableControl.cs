namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    /// <summary>
    /// Internal interface, which declares tabable widgets to have the following public members.
    /// </summary>
    public interface ITabableControl
    {
        /// <summary>
        /// Returns a pointer to the parent Tab widget.
        /// </summary>
        TabableParentType Widget { get; }

        /// <summary>
        /// Returns the Tab object which currently has focus.
        /// </summary>
        /// <returns>The tab with focus.</returns>
        Tab GetActiveTab();

        /// <summary>
        /// Returns the index of the Tab object which currently has focus or -1 (invalid index) if no such tab exists.
        /// </summary>
        /// <returns>An integer representing the index of the tab which has focus.</returns>
        int GetActiveTabIndex();

        /// <summary>
        /// Sets the specified Tab focus.
        /// </summary>
        /// <param name="tab">The tab to focus.</param>
        void SetActiveTab(Tab tab);

        /// <summary>
        /// Sets the Tab specified (through its id) focus.
        /// </summary>
        /// <param name="tabId">The id of the tab to focus.</param>
        void SetActiveTab(string tabId);

        /// <summary>
        /// Sets the Tab specified (through its index) focus.
        /// </summary>
        /// <param name="tabIndex">The index of the tab to focus.</param>
        void SetActiveTab(int tabIndex);
    }

    /// <summary>
    /// Declares the parent widget type on which a ITabableControl lives.
    /// </summary>
    public enum TabableParentType
    {
        /// <summary>
        /// Tabable parent is an Accordion widget.
        /// </summary>
        Accordion,

        /// <summary>
        /// Tabable parent is a Tabs widget.
        /// </summary>
        Tabs
    }
}

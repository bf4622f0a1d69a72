using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    //Manages Tabs:
    //  - Tab Selection
    //  - Tab Ordering
    internal class TabManager
    {
        public TabManager()
        {
        }

        private List<Tab> _items;

        /// <summary>
        /// The Tab instances on this control
        /// </summary>
        public List<Tab> Items
        {
            get
            {
                return _items ?? (_items = new List<Tab>());
            }
        }

        public void Add(Tab tab)
        {
            //the index of the tab is the next sequence 
            tab.Index = Items.Count;

            //add it to the list
            Items.Add(tab);

            // A tab that is already selected clears the selection on every earlier tab, so the
            // last one wins.
            if (tab.IsSelected)
            {
                //we have a new tab - set it now.
                SelectedTab = tab;
            }
            //always select the first tab
            else if (Items.Count == 1)
            {
                SelectedTab = tab;
            }
        }

        private Tab _selectedTab;

        /// <summary>
        /// The currently selected tab.
        /// </summary>
        public Tab SelectedTab
        {
            get 
            {
                foreach (Tab tab in this.Items)
                {
                    if (tab.IsSelected)
                    {
                        return tab;
                    }
                }

                // The getter has a side effect: with no tab selected, it marks the first tab
                // selected.
                if (Items.Count > 0)
                {
                    //nothing is explicitly selected - return the first tab, and select it
                    this.Items[0].IsSelected = true;
                    _selectedTab = Items[0];
                    return Items[0];
                }

                return null; 
            }
            set
            {
                foreach (Tab tab in this.Items)
                {
                    tab.IsSelected = (tab == value) ? true : false;
                }
            }
        }

        /// <summary>
        /// Gets or sets the selected tab index.
        /// </summary>
        public int SelectedTabIndex
        {
            get
            {
                var selectedTab = this.SelectedTab;
                // With no tabs, index 0 is reported even though no tab exists.
                return (selectedTab == null) ? 0 : selectedTab.Index;
            }
            set
            {
                // Out-of-range indexes, including negative ones, are ignored and keep the current
                // selection.
                if (value < Items.Count && value >= 0)
                {
                    this.SelectedTab = Items[value];
                }
            }
        }

        public void SelectTab(string tabId)
        {
            foreach (Tab tab in this.Items)
            {
                // Only the first tab with a matching ID is selected. If nothing matches, the
                // selection is unchanged.
                if (tab.ID == tabId)
                {
                    SelectedTab = tab;
                    break;
                }
            }
        }
    }
}

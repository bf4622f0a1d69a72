namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Globalization;
    
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    
    /// <summary>
    /// A Taxonomy implementation of ITreeDataSOurce
    /// </summary>
    internal class TaxonomyTreeDataSource : TreeDataSource
    {
        // the Taxonomy manager
        private ITaxonomyManager _taxonomyManager;
        private ITaxonomyItemManager _taxonomyItemManager;

        /// <summary>
        /// Default constructor
        /// </summary>
        internal TaxonomyTreeDataSource() { }

        #region Properties

        /// <summary>
        /// Gets the current Taxonomy manager object.
        /// </summary>
        private ITaxonomyManager TaxonomyManager
        {
            get
            {
                return this._taxonomyManager ?? (this._taxonomyManager = ApiServiceFactory.Get<ITaxonomyManager>(RequestInformation));
            }
        }

        /// <summary>
        /// Gets the current Taxonomy Item manager object.
        /// </summary>
        private ITaxonomyItemManager TaxonomyItemManager
        {
            get
            {
                return this._taxonomyItemManager ?? (this._taxonomyItemManager = ApiServiceFactory.Get<ITaxonomyItemManager>(RequestInformation));
            }
        }        
        #endregion

        #region "Delegates"
        
        /// <summary>
        /// Gets the tree hierarchy for the taxonomyData.
        /// </summary>
        /// <param name="criteria">Defines parameters for fetching the tree.</param>
        /// <param name="includeItems">If true, <see cref="TaxonomyItemData" /> will be returned in the result.</param>
        /// <param name="type">The type of taxonomy category to return (Category or Tag.)</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="taxonomyOrderByField">Provides the order by property to order Taxonomies by.</param>
        /// <param name="taxonomyItemOrderByField">Provides the order by property to order TaxonomyItems by.</param>
        internal TaxonomyData GetTree(TreeCriteria criteria, bool includeItems = false, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.Category, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, TaxonomyProperty taxonomyOrderByField = TaxonomyProperty.Name, TaxonomyItemProperty taxonomyItemOrderByField = TaxonomyItemProperty.Title)
        {
            return this.RunWithInternalAdmin(() => this.GetTreeHelper(criteria, includeItems, type, orderByDirection, taxonomyOrderByField, taxonomyItemOrderByField));
        }

        /// <summary>
        /// Helper method for fetching the taxonomy hierarchy,
        /// </summary>
        /// <param name="treeCriteria">Defines parameters for fetching the tree.</param>
        /// <param name="includeItems">If true, <see cref="TaxonomyItemData" /> will be returned in the result.</param>
        /// <param name="type">The type of taxonomy category to return (Category or Tag.)</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="taxonomyOrderByField">Provides the order by property to order Taxonomies by.</param>
        /// <param name="taxonomyItemOrderByField">Provides the order by property to order TaxonomyItems by.</param>
        private TaxonomyData GetTreeHelper(TreeCriteria treeCriteria, bool includeItems = false, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.Category, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, TaxonomyProperty taxonomyOrderByField = TaxonomyProperty.Name, TaxonomyItemProperty taxonomyItemOrderByField = TaxonomyItemProperty.Title)
        {
            // Only depth 0 (whole tree) and depth 1 (this level only) are supported; any other
            // value throws before any data is loaded.
            if (treeCriteria.TreePagingInfo.Depth != 0 && treeCriteria.TreePagingInfo.Depth != 1)
            {
                throw new ArgumentException("TaxonomyTreeDataSource only supports two PageDepth levels:  '0' (Zero) - No limit returns the entire tree, and '1' (One) - Returns only the target ID level; child containers are returned empty, their contents should be fetched later as-needed.");
            }

            TaxonomyData taxonomyData = null;

            if (treeCriteria.TreePagingInfo.Depth > 0)
            {
                // Check for an existing taxonomyData object
                taxonomyData = this.TaxonomyManager.GetItem(treeCriteria.Id);
            }
            else
            {
                // Depth 0 requests the full tree in one call, with int.MaxValue as the level
                // limit.
                taxonomyData = this.TaxonomyManager.GetTree(treeCriteria.Id, int.MaxValue, includeItems, null, type, EkEnumeration.TaxonomyItemsSortOrder.AssignedOrder);
            }
            
            if (taxonomyData != null)
            {
                if (includeItems)
                {
                    // Items are attached only to the returned top node, not to nested taxonomies.
                    this.AddTaxonomyItems(taxonomyData, orderByDirection, taxonomyItemOrderByField);
                }
            }

            return taxonomyData;
        }

        /// <summary>
        /// Add child Taxonomy Items to the parent taxonomy object
        /// </summary>
        /// <param name="taxonomyData">The current taxonomy object to fill with Taxonomy Items.</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="taxonomyItemOrderByField">Provides the order by property to order TaxonomyItems by.</param>
        private void AddTaxonomyItems(TaxonomyData taxonomyData, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, TaxonomyItemProperty taxonomyItemOrderByField = TaxonomyItemProperty.Title)
        {
            // The item query is skipped when the taxonomy reports no items, saving a round trip.
            if (taxonomyData != null && taxonomyData.ItemCount > 0)
            {
                // Add the child taxonomy items to the parent taxonomy object
                TaxonomyItemCriteria criteria = new TaxonomyItemCriteria();
                
                // Add the order by criteria's
                criteria.OrderByField = taxonomyItemOrderByField;
                criteria.OrderByDirection = orderByDirection;

                criteria.AddFilter(TaxonomyItemProperty.TaxonomyId, CriteriaFilterOperator.EqualTo, taxonomyData.Id);
                // Items must match the content language both in their assignment and in
                // themselves.
                criteria.AddFilter(TaxonomyItemProperty.AssignmentLanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                criteria.AddFilter(TaxonomyItemProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);

                List<TaxonomyItemData> taxonomyItemList = this.TaxonomyItemManager.GetList(criteria);
                
                if (taxonomyItemList != null && taxonomyItemList.Count > 0)
                {
                    // An empty result leaves any existing TaxonomyItems untouched rather than
                    // clearing them.
                    taxonomyData.TaxonomyItems = taxonomyItemList.ToArray();
                }
            }
        }

        /// <summary>
        /// Gets the tree hierarchy for a specific taxonomy.
        /// </summary>
        /// <param name="rootId">The root taxonomyId in string format.</param>
        /// <param name="countTable">A table containing previously fetched data counts.</param>
        /// <param name="includeItems">If true, <see cref="TaxonomyItemData" /> will be returned in the result.</param>
        /// <param name="type">The type of taxonomy category to return (Category or Tag.)</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="taxonomyOrderByField">Provides the order by property to order Taxonomies by.</param>
        /// <param name="taxonomyItemOrderByField">Provides the order by property to order TaxonomyItems by.</param>
        /// <param name="currentNode">The current taxonomy data object to populate.</param>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed", Justification = "This is a private class and currentNode enables a note fetch optimization")]
        internal TaxonomyData GetTree(string rootId, Dictionary<string, int> countTable = null, bool includeItems = false, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.Category, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, TaxonomyProperty taxonomyOrderByField = TaxonomyProperty.Name, TaxonomyItemProperty taxonomyItemOrderByField = TaxonomyItemProperty.Title, TaxonomyData currentNode = null)
        {
            return this.RunWithInternalAdmin(() =>
            {
                long taxonomyId;
                if (long.TryParse(rootId, out taxonomyId))
                {
                    return this.GetTreeHelper(taxonomyId, countTable, includeItems, type, orderByDirection, taxonomyOrderByField, taxonomyItemOrderByField, currentNode);
                }

                return null;
            });
        }

        /// <summary>
        /// Recursive helper method for populating the taxonomy hierarchy,
        /// </summary>
        /// <param name="taxonomyId">The taxonomy ID in long format.</param>
        /// <param name="countTable">A table containing previously fetched data counts.</param>
        /// <param name="includeItems">If true, <see cref="TaxonomyItemData" /> will be returned in the result.</param>
        /// <param name="type">The type of taxonomy category to return (Category or Tag.)</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="taxonomyOrderByField">Provides the order by property to order Taxonomies by.</param>
        /// <param name="taxonomyItemOrderByField">Provides the order by property to order TaxonomyItems by.</param>
        /// <param name="currentNode">The current taxonomy data object to populate.</param>
        private TaxonomyData GetTreeHelper(long taxonomyId, Dictionary<string, int> countTable = null, bool includeItems = false, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.Category, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, TaxonomyProperty taxonomyOrderByField = TaxonomyProperty.Name, TaxonomyItemProperty taxonomyItemOrderByField = TaxonomyItemProperty.Title, TaxonomyData currentNode = null)
        {
            // Check for an existing taxonomyData object
            TaxonomyData taxonomyData = currentNode ?? this.TaxonomyManager.GetItem(taxonomyId);

            if (taxonomyData != null)
            {
                //Check for that this taxonomyData Object has children taxonomies.
                if (taxonomyData.Taxonomy != null && taxonomyData.Taxonomy.Length > 0 && countTable != null)
                {
                    List<TaxonomyData> taxList = new List<TaxonomyData>();

                    foreach (TaxonomyData taxonomy in taxonomyData.Taxonomy)
                    {
                        TaxonomyData taxNode = this.TaxonomyManager.GetItem(taxonomy.Id);

                        if (taxNode != null)
                        {
                            // Children listed in the count table are expanded recursively; the
                            // others keep no subtaxonomies, so they render collapsed.
                            if (countTable.ContainsKey(taxonomy.Id.ToString(CultureInfo.InvariantCulture)))
                            {
                                // Send each child taxonomy into recursion to fill up its subtree.
                                this.GetTreeHelper(taxonomy.Id, countTable, includeItems, type, orderByDirection, taxonomyOrderByField, taxonomyItemOrderByField, taxNode);
                            }
                            else
                            {
                                taxNode.Taxonomy = null;
                            }

                            taxList.Add(taxNode);
                        }
                    }

                    taxonomyData.Taxonomy = taxList.ToArray();
                }

                if (includeItems)
                {
                    this.AddTaxonomyItems(taxonomyData, orderByDirection, taxonomyItemOrderByField);
                }

                // HasChildren is cleared only when there are neither subtaxonomies nor items, so
                // leaf nodes show no expander.
                if (taxonomyData.Taxonomy == null || taxonomyData.Taxonomy.Length == 0)
                {
                    if (taxonomyData.TaxonomyItems == null || taxonomyData.TaxonomyItems.Length == 0)
                    {
                        taxonomyData.HasChildren = false;
                    }
                }
            }

            return taxonomyData;
        }
        #endregion
    }
}

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    
    /// <summary>
    /// A Folder implementation of ITreeDataSOurce
    /// </summary>
    internal class FolderTreeDataSource : TreeDataSource
    {
        // the Folder manager
        private IFolderManager _folderManager;

        #region Construct
        internal FolderTreeDataSource() { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the current folder manager object.
        /// </summary>
        private IFolderManager FolderManager
        {
            get
            {
                // Created on first use from the current request information, then reused for the
                // lifetime of this data source.
                return this._folderManager ?? (this._folderManager = ApiServiceFactory.Get<IFolderManager>(RequestInformation));
            }
        }        
        #endregion
        
        #region "Delegates"
        /// <summary>
        /// Gets the tree hierarchy for a specific folder.
        /// </summary>
        /// <param name="treeCriteria">Defines parameters for fetching the tree.</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="orderByField">Provides the order by property to order by.</param>
        internal FolderData GetTree(TreeCriteria treeCriteria, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, FolderProperty orderByField = FolderProperty.Path)
        {
            return this.RunWithInternalAdmin(() => this.GetTreeHelper(treeCriteria, orderByDirection, orderByField));
        }

        /// <summary>
        /// Recursive helper method for populating the folder hierarchy,
        /// </summary>
        /// <param name="treeCriteria">Defines parameters for fetching the tree.</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="orderByField">Provides the order by property to order by.</param>
        /// <param name="currentNode">The current folder data object to populate.</param>
        private FolderData GetTreeHelper(TreeCriteria treeCriteria, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, FolderProperty orderByField = FolderProperty.Path, FolderData currentNode = null)
        {
            // Check for an existing folderData object
            FolderData folderData = currentNode ?? this.FolderManager.GetItem(treeCriteria.Id, false);

            // Build the folder criteria object to search for child folders.
            FolderCriteria folderCriteria = new FolderCriteria();

            // Add the parentID filter.
            folderCriteria.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.EqualTo, treeCriteria.Id);

            // Add the IsStrtPage filter
            folderCriteria.AddFilter(FolderProperty.IsStartPage, CriteriaFilterOperator.NotEqualTo, treeCriteria.Id);

            // Add the order by criteria's
            folderCriteria.OrderByField = orderByField;
            folderCriteria.OrderByDirection = orderByDirection;

            // Configure paging based on the tree paging info.
            if (treeCriteria.TreePagingInfo.RecordsPerPage <= 0)
            {
                // fall back to the criteria's default page size
                treeCriteria.TreePagingInfo.RecordsPerPage = folderCriteria.PagingInfo.RecordsPerPage;
            }

            // The tree paging object is shared, not copied, so the list call's page totals are
            // written back into the caller's criteria.
            folderCriteria.PagingInfo = treeCriteria.TreePagingInfo;


            List<FolderData> folderList = this.FolderManager.GetList(folderCriteria);

            if (folderList != null && folderList.Count > 0)
            {
                // When more pages remain, a placeholder node with Id 0 is appended so the tree can
                // request the next page, e.g. page 1 of 3 yields NextPageNumber 2.
                if (folderCriteria.PagingInfo.RecordsPerPage > 0 && folderCriteria.PagingInfo.CurrentPage < folderCriteria.PagingInfo.TotalPages)
                {
                    folderList.Add(new FolderDataPageNode()
                        {
                            Id = 0,
                            ParentId = treeCriteria.Id,
                            NextPageNumber = folderCriteria.PagingInfo.CurrentPage + 1
                        });
                }

                folderData.ChildFolders = folderList.ToArray();

                // Depth 0 means no limit; depth 1 stops after this level; for depth 3 the children
                // are loaded with depth 2, then their children with depth 1.
                if (treeCriteria.TreePagingInfo.Depth == 0 || treeCriteria.TreePagingInfo.Depth > 1)
                {
                    // decrement the depth and pass it recursively.
                    int previousDepth = treeCriteria.TreePagingInfo.Depth;
                    // The shared criteria is changed for each child and restored afterwards, so
                    // the caller sees its original depth, page and id.
                    int previousPage = treeCriteria.TreePagingInfo.CurrentPage;
                    long previousId = treeCriteria.Id;

                    if (treeCriteria.TreePagingInfo.Depth != 0)
                    {
                        treeCriteria.TreePagingInfo.Depth--;
                    }

                    // Each child subtree starts at its first page regardless of which page of this
                    // level was requested.
                    treeCriteria.TreePagingInfo.CurrentPage = 1;

                    foreach (FolderData folder in folderList)
                    {
                        // The paging placeholder is skipped here only if it reports no children.
                        if (folder.HasChildren)
                        {
                            treeCriteria.Id = folder.Id;
                            this.GetTreeHelper(treeCriteria, orderByDirection, orderByField, folder);
                        }
                    }

                    treeCriteria.TreePagingInfo.CurrentPage = previousPage;

                    treeCriteria.TreePagingInfo.Depth = previousDepth;
                    treeCriteria.Id = previousId;
                }
            }

            return folderData;
        }
        
        /// <summary>
        /// Gets the tree hierarchy for a specific folder.
        /// </summary>
        /// <param name="rootId">The root folderId in string format.</param>
        /// <param name="countTable">A table containing previously fetched data counts.</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="orderByField">Provides the order by property to order by.</param>
        internal FolderData GetTree(string rootId, Dictionary<string, int> countTable = null, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, FolderProperty orderByField = FolderProperty.Path)
        {
            return this.RunWithInternalAdmin(() =>
            {
                long folderId;
                if (long.TryParse(rootId, out folderId))
                {
                    return this.GetTreeHelper(folderId, countTable, orderByDirection, orderByField);
                }

                return null;
            });
        }

        /// <summary>
        /// Recursive helper method for populating the folder hierarchy,
        /// </summary>
        /// <param name="folderId">The folder ID in long format.</param>
        /// <param name="countTable">A table containing previously fetched data counts.</param>
        /// <param name="orderByDirection">Provides the order by direction (ASC, DESC.)</param>
        /// <param name="orderByField">Provides the order by property to order by.</param>
        /// <param name="currentNode">The current folder data object to populate.</param>
        private FolderData GetTreeHelper(long folderId, Dictionary<string, int> countTable = null, EkEnumeration.OrderByDirection orderByDirection = EkEnumeration.OrderByDirection.Ascending, FolderProperty orderByField = FolderProperty.Path, FolderData currentNode = null)
        {
            // Check for an existing folderData object
            FolderData folderData = currentNode ?? this.FolderManager.GetItem(folderId, false);
            int count = 0;
            
            if (countTable == null)
            {
                // With no count table the whole subtree is loaded, with no limit on children per
                // level.
                count = int.MaxValue;
            }
            else
            {
                // A folder missing from the table gets count 0, so its children are not fetched
                // and it stays collapsed.
                count = countTable.ContainsKey(folderId.ToString(CultureInfo.InvariantCulture)) ? countTable[folderId.ToString(CultureInfo.InvariantCulture)] : 0;
            }

            if (folderData != null && folderData.HasChildren && count > 0)
            {
                // Build the folder criteria object to search for child folders.
                FolderCriteria folderCriteria = new FolderCriteria();

                // Add the parentID filter.
                folderCriteria.AddFilter(FolderProperty.ParentId, CriteriaFilterOperator.EqualTo, folderId);

                // Add the IsStrtPage filter
                folderCriteria.AddFilter(FolderProperty.IsStartPage, CriteriaFilterOperator.NotEqualTo, folderId);

                // Add the order by criteria's
                folderCriteria.OrderByField = orderByField;
                folderCriteria.OrderByDirection = orderByDirection;

                // Fetch up to the counted number of children on a single page
                folderCriteria.PagingInfo = new PagingInfo
                                                {
                                                    CurrentPage = 1,
                                                    RecordsPerPage = count
                                                };

                List<FolderData> folderList = this.FolderManager.GetList(folderCriteria);

                if (folderList != null && folderList.Count > 0)
                {
                    // RecordsPerPage equals the counted children, so normally only one page exists
                    // and no placeholder is added.
                    if (folderCriteria.PagingInfo.RecordsPerPage > 0 && folderCriteria.PagingInfo.CurrentPage < folderCriteria.PagingInfo.TotalPages)
                    {
                        folderList.Add(new FolderDataPageNode()
                            {
                                Id = 0,
                                ParentId = folderId,
                                NextPageNumber = folderCriteria.PagingInfo.CurrentPage + 1
                            });
                    }

                    folderData.ChildFolders = folderList.ToArray();

                    // Send each child folder into recursion to fill up its subtree.
                    foreach (FolderData folder in folderList)
                    {
                        // The recursion passes each child as currentNode, so it is not fetched
                        // again.
                        this.GetTreeHelper(folder.Id, countTable, orderByDirection, orderByField, folder);
                    }
                }
            }

            return folderData;
        }

        #endregion
    }
}

/*
 * Decides which tree nodes a visitor keeps, from whether the root is included, the page size and
 * the page number. CmsDataVisitorBase creates one lazily from its own settings. Before adding each
 * node it calls SkipNode, and it compares the current level with StartLevel to choose whether the
 * node goes under its parent or into the top-level items.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System.Collections.Generic;

    using Jallavik.Cms.Framework.UI.Tree;

    internal class TreePager
    {
        #region Fields

        private List<string> _ajaxedSiblingIdTable;

        private Dictionary<string, int> _siblingCounter;

        /// <summary>
        /// A value of -1 means not yet computed; StartIndex and MoreIndex each compute and cache
        /// their value on first read.
        /// </summary>
        private int _startIndex = -1;

        private int _moreIndex = -1;

        #endregion

        #region Constructors

        private TreePager()
        {
        }

        internal TreePager(bool includeRoot, int pageSize, int pageNumber, string startId)
        {
            this.IncludeRoot = includeRoot;
            this.PageSize = pageSize;
            this.PageNumber = pageNumber;
            this.StartId = startId;
        }

        #endregion Constructors

        #region Properties

        private bool IncludeRoot { get; set; }

        private int PageSize { get; set; }

        private int PageNumber { get; set; }

        private string StartId { get; set; }

        private Dictionary<string, int> SiblingCounter
        {
            get
            {
                return this._siblingCounter ?? (this._siblingCounter = new Dictionary<string, int>());
            }
        }

        private int StartIndex
        {
            get
            {
                if (this._startIndex >= 0)
                {
                    return this._startIndex;
                }

                // Example: PageSize 10 and PageNumber 3 give 10 * (3 - 1) = 20, and MoreIndex is
                // then 20 + 10 = 30.
                return this._startIndex = this.PageSize * (this.PageNumber - 1);
            }
        }

        private int MoreIndex
        {
            get
            {
                if (this._moreIndex >= 0)
                {
                    return this._moreIndex;
                }

                return this._moreIndex = this.StartIndex + this.PageSize;
            }
        }

        internal int StartLevel
        {
            get
            {
                // Level 0 holds the root, so without IncludeRoot the first kept level is 1.
                if (!this.IncludeRoot)
                {
                    return 1;
                }

                return 0;
            }
        }

        #endregion Properties

        #region Internal Methods

        internal void AjaxedSiblings(string[] ids)
        {
            if (ids != null && ids.Length > 0)
            {
                this._ajaxedSiblingIdTable = new List<string>();
                this._ajaxedSiblingIdTable.AddRange(ids);
            }
        }

        internal bool SkipNode(ITreeNode node, ITreeNode parentNode, int level)
        {   
            // && binds tighter than ||, so a node is skipped if it lies above StartLevel, or if
            // its parent exists and has More set.
            return level < this.StartLevel || parentNode != null && parentNode.More;
        }

        protected bool NodeInInclusionList(ITreeNode node)
        {
            // Returns false when no ids were registered or the node has no id.
            if (this._ajaxedSiblingIdTable == null || this._ajaxedSiblingIdTable.Count == 0 || node == null || string.IsNullOrEmpty(node.Id))
            {
                return false;
            }

            return this._ajaxedSiblingIdTable.Contains(node.Id);
        }

        #endregion
    }
}

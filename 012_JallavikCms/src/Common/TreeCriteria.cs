namespace Jallavik.Cms.Common
{
    using System;

    /// <summary>
    /// Criteria that pick a tree node by Id and control how much of the tree below it comes back;
    /// ToCacheKey turns these settings into a cache key.
    /// </summary>
    [Serializable]
    public class TreeCriteria
    {
        #region Constructors

        public TreeCriteria()
        {
            this.Id = 0L;

            this.TreePagingInfo = new Jallavik.Cms.TreePagingInfo();
        }

        /// <summary>
        /// Both parameters are optional, so a call with no arguments matches the parameterless
        /// constructor and does not compile. A null paging value is replaced with a new default, so
        /// TreePagingInfo is never null straight after construction.
        /// </summary>
        public TreeCriteria(long id = 0L, TreePagingInfo treePagingInfo = null)
        {
            this.Id = id;

            this.TreePagingInfo = treePagingInfo ?? new TreePagingInfo();
        }

        #endregion Constructors

        #region Properties

        public long Id { get; set; }

        /// <summary>
        /// This is optional. 
        /// It is expected that all content objects get the language
        /// specific items.
        /// </summary>
        public Int64? LanguageId { get; set; }

        /// <summary>
        /// If the node/taxonomy is not a terminating Tree, it can return sub nodes or taxonomies by default.
        /// If you don't need sub nodes or taxonomies, set this to 0
        /// </summary>
        public TreePagingInfo TreePagingInfo { get; set; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Every field that changes the result must appear here, or two different requests would
        /// share one cache entry. A null LanguageId prints as "null", so it stays distinct from any
        /// real id. For example, Id 5, no language, depth 1, 20 per page, page 2 gives
        /// "Id:5,LanguageId:null,Depth:1,PageSize:20,Page:2".
        /// </summary>
        public virtual string ToCacheKey()
        {
            // This throws if TreePagingInfo was later set to null through the public setter.
            return string.Format(
                "Id:{0},LanguageId:{1},Depth:{2},PageSize:{3},Page:{4}",
                Id.ToString(),
                LanguageId.HasValue ? LanguageId.ToString() : "null",
                TreePagingInfo.Depth.ToString(),
                TreePagingInfo.RecordsPerPage.ToString(),
                TreePagingInfo.CurrentPage.ToString());
        }

        #endregion Methods
    }
}

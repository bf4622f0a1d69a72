using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Event Handler for Jallavik.Cms item's search indexing
    /// </summary>
    class SearchTagStrategy : TagStrategy
    {
        private ICrawler Crawler { get; set; }

        /// <summary>
        /// Create a new instance of the <see cref="SearchTagStrategy"/> class
        /// </summary>
        public SearchTagStrategy()
        {
            this.Crawler = ObjectFactory.GetCrawler();
        }

        #region OnAfterObjectTagged(TagAssignmentData tag, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_tag event.
        /// </summary>
        public override void OnAfterObjectTagged(TagAssignmentData tagAssignment, CmsEventArgs eventArgs)
        {
            this.Crawler.TagObject(tagAssignment);
        }
        #endregion

        #region OnAfterObjectTagDeleted(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_tagdelete event.
        /// </summary>
        public override void OnAfterObjectTagDeleted(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId, CmsEventArgs eventArgs)
        {
            // The full assignment key (tag, object, type and user) is passed so only that one
            // assignment is removed.
            this.Crawler.DeleteObjectTag(tagId, objectId, objectType, userId);
        }
        #endregion
    }
}

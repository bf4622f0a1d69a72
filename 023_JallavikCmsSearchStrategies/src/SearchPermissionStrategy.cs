/*
 * Propagates permission changes to the search index: each handler forwards its arguments unchanged
 * to the matching crawler method, covering permission entries being added, updated or deleted,
 * inheritance being switched and the private setting being switched.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Search.Strategies
{
    public class SearchPermissionStrategy : PermissionStrategy
    {
        private ICrawler Crawler { get; set; }

        public SearchPermissionStrategy()
        {
            Crawler = ObjectFactory.GetCrawler();
        }

        public override void OnAfterAddPermissionData(PermissionData data, CmsEventArgs eventArgs)
        {
            Crawler.AddPermission(data);
        }

        public override void OnAfterDeletePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {
            Crawler.DeletePermission(data);
        }

        public override void OnAfterUpdatePermissionData(PermissionData data, CmsEventArgs eventArgs)
        {
            Crawler.UpdatePermission(data);
        }

        /// <summary>
        /// For inheritance and private-setting changes the crawler receives the item id, the
        /// request type string and the new on/off flag rather than a permission object.
        /// </summary>
        public override void OnAfterUpdateItemInheritance(long itemId, string requestType, bool enable, CmsEventArgs eventArgs)
        {
            Crawler.UpdateItemInheritance(itemId, requestType, enable);
        }

        public override void OnAfterUpdatePrivateSetting(long itemId, string requestType, bool enable, CmsEventArgs eventArgs)
        {
            Crawler.UpdatePrivateSetting(itemId, requestType, enable);
        }
    }
}

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Cms_CmsMessageStrategy
    /// </summary>
    public class Cms_CmsMessageStrategy : CmsMessageStrategy
    {
        /// <summary>
        /// This method is invoked after a cms message is deleted
        /// </summary>
        /// <param name="id">id of the deleted cms message</param>
        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cache entry is dropped.
            base.OnAfterDelete(id, eventArgs);
            // The key prefix and id must match the key the message was cached under, or the old
            // entry stays in the cache.
            Context.Cache.Invalidate("cmsMessage:" + id);
        }

        /// <summary>
        /// This method is invoked after a cms message is updated (added, or edited).
        /// </summary>
        public override void OnAfterUpdate(Messaging.CmsMessageData cmsMessageData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdate(cmsMessageData, eventArgs);
            // Adds and edits both land here, so this same key is cleared on every save.
            Context.Cache.Invalidate("cmsMessage:" + cmsMessageData.Id);
        }
    }
}

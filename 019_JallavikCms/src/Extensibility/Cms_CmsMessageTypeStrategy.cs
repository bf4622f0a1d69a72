namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Cms_CmsMessageTypeStrategy
    /// </summary>
    public class Cms_CmsMessageTypeStrategy : CmsMessageTypeStrategy
    {
        /// <summary>
        /// This method is invoked after a cms message type is deleted
        /// </summary>
        /// <param name="id">id of the deleted cms message type</param>
        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cache entry is dropped.
            base.OnAfterDelete(id, eventArgs);
            // This prefix differs from the message prefix, so types and messages with the same id
            // do not clear each other's entries.
            Context.Cache.Invalidate("cmsMessageTypeCache:" + id);
        }

        /// <summary>
        /// This method is invoked after a cms message type is updated (added, or edited).
        /// </summary>
        public override void OnAfterUpdate(Messaging.CmsMessageTypeData cmsMessageTypeData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdate(cmsMessageTypeData, eventArgs);
            // Adds and edits both land here, so this key is cleared after every save of a type.
            Context.Cache.Invalidate("cmsMessageTypeCache:" + cmsMessageTypeData.Id);
        }
    }
}

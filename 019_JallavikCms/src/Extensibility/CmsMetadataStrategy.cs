/*
 * Invalidates the cached meta type entry, keyed "metadataType:" plus its id, after the base delete
 * or edit hook completes.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// CmsMetadataStrategy
    /// </summary>
    public class CmsMetadataStrategy : MetaDataStrategy
    {
        /// <summary>
        /// OnAfterMetaTypeDeleted
        /// </summary>
        /// <param name="metaTypeId">long</param>
        /// <param name="eventArgs">CmsEventArgs</param>
        public override void OnAfterMetaTypeDeleted(long metaTypeId, CmsEventArgs eventArgs)
        {
            base.OnAfterMetaTypeDeleted(metaTypeId, eventArgs);
            Context.Cache.Invalidate("metadataType:" + metaTypeId);

        }

        /// <summary>
        /// Edits use metaType.Id, so they clear the same key the delete hook builds from its id
        /// argument.
        /// </summary>
        public override void OnAfterMetaTypeEdited(MetaTypeBaseData metaType, CmsEventArgs eventArgs)
        {
            base.OnAfterMetaTypeEdited(metaType, eventArgs);
            Context.Cache.Invalidate("metadataType:" + metaType.Id);
        }
    }
}

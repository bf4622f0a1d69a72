/*
 * Hooks that fire after meta types change: added and edited pass the MetaTypeBaseData, and deleted
 * passes only the id. There are no before hooks here, and every body is empty.
 */
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Security;

namespace Jallavik.Cms.Extensibility
{
    public abstract class MetaDataStrategy : StrategyBase
    {
        public MetaDataStrategy()
        {
        }

        public virtual void OnAfterMetaTypeAdded( MetaTypeBaseData metaType, CmsEventArgs eventArgs)
        {}

        public virtual void OnAfterMetaTypeEdited(MetaTypeBaseData metaType, CmsEventArgs eventArgs)
        { }

        public virtual void OnAfterMetaTypeDeleted(long metaTypeId, CmsEventArgs eventArgs)
        { }
    }
}

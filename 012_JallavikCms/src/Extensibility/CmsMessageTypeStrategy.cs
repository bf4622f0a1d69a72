using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for message types. They cannot prevent the delete or update they report.
    /// </summary>
    public abstract class CmsMessageTypeStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public CmsMessageTypeStrategy()
        {
        }

        /// <summary>
        /// Occurs after CMSMessageType has been deleted.
        /// </summary>
        /// <param name="id">The message id.</param>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after cmsMessageType is updated with new cmsMessageTypeDataObject
        /// </summary>
        /// <param name="cmsMessageTypeDataObject">The Message data.</param>
        public virtual void OnAfterUpdate(CmsMessageTypeData cmsMessageTypeDataObject, CmsEventArgs eventArgs)
        { }
    }
}

using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for CMS messages. These run once the change is done, so they can react to it but
    /// cannot stop it.
    /// </summary>
    public abstract class CmsMessageStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public CmsMessageStrategy()
        {
        }

        /// <summary>
        /// Occurs after CMSMessage has been deleted.
        /// </summary>
        /// <param name="id">The message id.</param>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after cmsMessage is updated with new cmsMessageDataObject
        /// </summary>
        /// <param name="cmsMessageDataObject">The Message data.</param>
        public virtual void OnAfterUpdate(CmsMessageData cmsMessageDataObject, CmsEventArgs eventArgs)
        { }
    }
}

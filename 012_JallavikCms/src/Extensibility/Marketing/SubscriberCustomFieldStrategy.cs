using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Marketing;

namespace Jallavik.Cms.Extensibility.Marketing
{
    /// <summary>
    /// Hooks for the custom field values tied to a subscriber.
    /// </summary>
    public abstract class SubscriberCustomFieldStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public SubscriberCustomFieldStrategy() 
        { }

        /// <summary>
        /// Occurs before the SubscriberCustomField has been added.
        /// </summary>
        /// <param name="subscribercustomfielddata">The subscriber custom field data.</param>
        public virtual void OnBeforeAdd(SubscriberCustomFieldData subscribercustomfielddata, CmsEventArgs eventArgs)
        {   }

        /// <summary>
        /// Occurs after the SubscriberCustomField has been added.
        ///  </summary>
        /// <param name="subscribercustomfielddata">The subscriber custom field data.</param>
        public virtual void OnAfterAdd(SubscriberCustomFieldData subscribercustomfielddata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before the SubscriberCustomField has been updated.
        /// </summary>
        /// <param name="subscribercustomfielddata">The subscriber custom field data.</param>
        public virtual void OnBeforeUpdate(SubscriberCustomFieldData subscribercustomfielddata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the SubscriberCustomField has been updated.
        /// </summary>
        /// <param name="subscribercustomfielddata">The subscriber custom field data.</param>
        public virtual void OnAfterUpdate(SubscriberCustomFieldData subscribercustomfielddata, CmsEventArgs eventArgs)
        {}

        /// <summary>
        /// Occurs before the SubscriberCustomField is being deleted.
        /// </summary>
        /// <param name="id">The subscriber custom field id.</param>
        public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the SubscriberCustomField has been deleted.
        /// </summary>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }
    }
}

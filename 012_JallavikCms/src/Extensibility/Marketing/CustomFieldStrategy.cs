using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Marketing;

namespace Jallavik.Cms.Extensibility.Marketing
{
    /// <summary>
    /// Hooks for marketing custom field definitions, separate from the values stored for each
    /// subscriber.
    /// </summary>
    public abstract class CustomFieldStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public CustomFieldStrategy() 
        { }

        /// <summary>
        /// Occurs before the CustomField has been added.
        /// </summary>
        /// <param name="customfielddata">The custom field data.</param>
        public virtual void OnBeforeAdd(CustomFieldData customfielddata, CmsEventArgs eventArgs)
        {   }

        /// <summary>
        /// Occurs after the CustomField has been added.
        ///  </summary>
        /// <param name="customfielddata">The custom field data.</param>
        public virtual void OnAfterAdd(CustomFieldData customfielddata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before the CustomField has been updated.
        /// </summary>
        /// <param name="customfielddata">The custom field data.</param>
        public virtual void OnBeforeUpdate(CustomFieldData customfielddata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the CustomField has been updated.
        /// </summary>
        /// <param name="customfielddata">The custom field data.</param>
        public virtual void OnAfterUpdate(CustomFieldData customfielddata, CmsEventArgs eventArgs)
        {}

        /// <summary>
        /// Occurs before the customField is being deleted.
        /// </summary>
        /// <param name="id">The custom field id.</param>
        public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the customfield has been deleted.
        /// </summary>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }
    }
}

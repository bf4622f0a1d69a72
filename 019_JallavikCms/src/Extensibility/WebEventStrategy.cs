using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Override methods in this class to implement a WebEvents strategy.
    /// </summary>
    public abstract class WebEventStrategy : StrategyBase
    {
        /// <summary>
        /// Every hook in this class is an empty virtual method, so a derived strategy needs to
        /// override only the events it handles, and the rest do nothing.
        /// </summary>
        public WebEventStrategy()
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality before adding a web event.
        /// </summary>
        /// <param name="eventData">Information about the new web event being added</param>
        /// <param name="eventArgs">Information about the web event being added and whether add is allowed</param>
        public virtual void OnBeforeAdd(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after adding a web event
        /// </summary>
        /// <param name="eventData">Information about the new web event added</param>
        /// <param name="eventArgs">Information about the new web event added</param>
        public virtual void OnAfterAdd(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality before deleting a web event
        /// </summary>
        /// <param name="id">ID of the web event to be deleted</param>
        /// <param name="eventArgs">Information about the web event to be deleted and whether the delete is allowed</param>
        public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after deleting a web event
        /// </summary>
        /// <param name="id">ID of the web event deleted</param>
        /// <param name="eventArgs">Information about the web event that was deleted</param>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
        }


        /// <summary>
        /// Override this method to implement additional functionality before publishing a web event.
        /// </summary>
        /// <param name="eventData">Information about the new web event being published</param>
        /// <param name="eventArgs">Information about the web event being published and whether publish is allowed</param>
        public virtual void OnBeforePublish(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after publishing a web event
        /// </summary>
        /// <param name="eventData">Information about the new web event published</param>
        /// <param name="eventArgs">Information about the new web event published</param>
        public virtual void OnAfterPublish(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality before updating a web event.
        /// </summary>
        /// <param name="eventData">Information about the existing web event being updated</param>
        /// <param name="eventArgs">Information about the web event being updated and whether update is allowed</param>
        public virtual void OnBeforeUpdate(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after updating a web event
        /// </summary>
        /// <param name="eventData">Information about the web event updated</param>
        /// <param name="eventArgs">Information about the web event updated</param>
        public virtual void OnAfterUpdate(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality before adding/updating a web event variance.
        /// </summary>
        /// <param name="eventData">Information about the existing web event being updated/added with a variance.</param>
        /// <param name="eventArgs">Information about the web event being updated and whether update is allowed.</param>
        public virtual void OnBeforeAddVariance(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after adding/updating a web event variance
        /// </summary>
        /// <param name="eventData">Information about the web event updated with variance.</param>
        /// <param name="eventArgs">Information about the web event updated with variance.</param>
        public virtual void OnAfterAddVariance(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality before canceling a web event occurrence
        /// </summary>
        /// <param name="eventData">Information about the web event occurrence to be canceled.</param>
        /// <param name="eventArgs">Information about the web event occurrence to be canceled.</param>
        public virtual void OnBeforeCancelOccurrence(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after canceling a web event occurrence
        /// </summary>
        /// <param name="eventData">Information about the canceled web event occurrence</param>
        /// <param name="eventArgs">Information about the web event occurrence that was cancelled</param>
        public virtual void OnAfterCancelOccurrence(WebEventData eventData, CmsEventArgs eventArgs)
        {
        }
    }
}

#region Using Directives

using System;
using System.Diagnostics;

#endregion

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// IPublishEvent interface.
    /// 
    /// Message publisher contract.
    /// </summary>
    public interface IPublishEvent
    {
        /// <summary>
        /// Publish event.
        /// </summary>
        /// <param name="friendlyMessage"></param>
        /// <param name="translateFlag"></param>
        /// <param name="eventDetails"></param>
        /// <param name="eventType"></param>
        void PublishEvent(string friendlyMessage, bool translateFlag, string eventDetails, EventLogEntryType eventType);

        /// <summary>
        /// Publish event.
        /// </summary>
        /// <param name="friendlyMessage"></param>
        /// <param name="translateFlag"></param>
        /// <param name="ex"></param>
        /// <param name="eventType"></param>
        void PublishEvent(string friendlyMessage, bool translateFlag, Exception ex, EventLogEntryType eventType);

        /// <summary>
        /// Publish event switch.
        /// </summary>
        bool PublishEventFlag { get; }

        /// <summary>
        /// Event stack.
        /// </summary>
        string LastPublishedError { get; set; }

        /// <summary>
        /// Event stack.
        /// </summary>
        string LastPublishedWarning { get; set; }
    }
}

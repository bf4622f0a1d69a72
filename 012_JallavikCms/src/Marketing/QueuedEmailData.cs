namespace Jallavik.Cms.Marketing
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.Marketing;

    /// <summary>
    /// Wraps and augments EmailData with QueueData and SubscriberData properties.
    /// </summary>
    [Serializable]
    public class QueuedEmailData : EmailData
    {
        /// <summary>
        /// Gets or sets the queue content ID of the email.
        /// </summary>
        public long QueueId { get; set; }

        /// <summary>
        /// Gets or sets the <see cref="SubscriberData">Subscriber</see> associated with the email.
        /// </summary>
        public SubscriberData Subscriber { get; set; }        
    }
}

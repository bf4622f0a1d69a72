using System;
using System.Collections.Generic;
using System.ComponentModel;

using Jallavik.Cms.Common;
using Jallavik.Cms.Activity;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Hidden from IntelliSense and marked obsolete in favour of ActivityQueueManager, which works
    /// the same way.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Activity.ActivityQueueManager")]
    public class ActivityQueue : CmsApi<ActivityQueue>
    {
        private Jallavik.Cms.Activity.IActivityQueue _IActivityQueue;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityQueue"/> class.
        /// </summary>
        public ActivityQueue() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityQueue"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityQueue(ApiAccessMode mode)
            : base(mode)
        { }

        #region Activity Queue Service

        /// <summary>
        /// Gets an instance of the Activity Queue Service.
        /// </summary>
        private Jallavik.Cms.Activity.IActivityQueue GetActivityQueueInstance
        {
            get
            {
                // Created lazily once per instance from its request information.
                if (_IActivityQueue == null)
                {
                    _IActivityQueue = ObjectFactory.GetActivityQueue(this.RequestInformation);
                }
                return _IActivityQueue;
            }
        }

        #endregion

        #region Public API

        /// <summary>
        /// Queue adds the specified item to the activity queue.
        /// </summary>
        /// <param name="item">Item to be added to queue.</param>
        public void Queue(Jallavik.Cms.Activity.ActivityData item)
        {
            // No logging wraps this call, so any exception reaches the caller unlogged.
            this.GetActivityQueueInstance.Queue(item);
        }

        /// <summary>
        /// Dequeue removes and returns the item at the beginning 
        /// of the active activity queue.
        /// </summary>
        /// <returns> 
        /// Active activity queue item or null if queue is empty.
        /// </returns>
        public Jallavik.Cms.Activity.ActivityData Dequeue()
        {
            // Per the service contract in the summary, null means the queue is empty.
            return this.GetActivityQueueInstance.Dequeue();
        }

        #endregion
    }
}

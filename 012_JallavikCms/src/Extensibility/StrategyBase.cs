/*
 * Common base of the strategy hook classes, supplying their shared cancellation check.
 */
using Jallavik.Cms;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Extensibility
{
    public class StrategyBase
    {
        /// <summary>
        /// If IsCancelled is set, this logs an Information entry such as "MyMenuStrategy -
        /// OnBeforeAddMenu cancelled: Not allowed." using the runtime type name, then throws
        /// EventCancelledException; otherwise it returns without effect.
        /// </summary>
        public void CheckCancelAction(string eventName, CmsEventArgs eventArgs)
        {
            if (eventArgs.IsCancelled)
            {
                EkException.WriteToEventLog(
                    string.Format("{0} - {1} cancelled: {2}.", GetType().Name, eventName, eventArgs.CancellationMessage),
                    System.Diagnostics.EventLogEntryType.Information
                );

                throw new EventCancelledException(eventArgs.CancellationMessage, GetType().FullName, eventName, eventArgs.ObjectId);
            }
        }
    }
}

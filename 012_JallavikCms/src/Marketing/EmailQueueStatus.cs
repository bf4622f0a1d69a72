/*
 * Queue states accepted by IEmail.UpdateQueueStatus and UpdateQueuedEmail, with Cancelled listed
 * last.
 */
namespace Jallavik.Cms.Marketing
{
    public enum EmailQueueStatus
    {
        Scheduled, 
        ReadyForSending, 
        InProcess, 
        Completed, 
        Cancelled
    }
}

/*
 * Queue fields, the keys for IEmail's GetList overload that takes Criteria<QueueProperty>.
 */
namespace Jallavik.Cms.Marketing
{
    public enum QueueProperty
    {
        QueueId, 
        ContentId, 
        QueueStatus, 
        StartDate,
        FinishDate,
        Properties
    }
}

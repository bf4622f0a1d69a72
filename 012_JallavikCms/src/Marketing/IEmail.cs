/*
 * Defines email operations: adding and scheduling messages, tracking queue status, building a
 * queue's subscriber list, formatting per-subscriber text and fetching queued work. GetList is
 * overloaded on the criteria type, so EmailProperty criteria return emails and QueueProperty
 * criteria return queue entries.
 */
namespace Jallavik.Cms.Marketing
{
    using System.Collections.Generic;
    
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public interface IEmail : ICmsObject
    {
        void Add(EmailData emailData);
        void UpdateQueueStatus(long queueId, EmailQueueStatus queueStatus);
        void BuildSubscriberList(long QueueId);
        void UpdateQueuedEmail(long queueId, List<long> subscriberIdList, EmailQueueStatus status);
        string FormatMessage(SubscriberData subscriberdata, string Text, string BaseUrl, long EmailId,string campaignCode);
        string GetHtml(string WebPageUrl, string baseURL);
        long Schedule(EmailData scheduleData);
        EmailData GetItem(long emailId);
        List<EmailData> GetList(Criteria<EmailProperty> criteria);
        List<QueueData> GetList(Criteria<Jallavik.Cms.Marketing.QueueProperty> criteria);
        List<QueuedEmailData> GetQueuedEmail(int workUnit, string agent);
    }
}

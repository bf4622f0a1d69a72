/*
 * Exposes notification operations as ASMX web methods that pass their arguments straight through.
 * Send builds a new Notification object for each call. The reply and group-email methods go
 * through the notification service returned by ObjectFactory. Each Attachment method calls the
 * same service method as its plain counterpart, adding the document bytes and file name.
 */
using Jallavik.Cms.Activity;
using Jallavik.Cms.Framework.Notifications;
using System;
using System.Web;
using System.Web.Services;

namespace Jallavik.Cms.WebServices
{
    [WebService(Namespace = "http://services.example/webservices/")]
    [WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
    public class NotificationService : WebService
    {
        public NotificationService()
        {
        }

        [WebMethod]
        public void Send(ActivityData activity)
        {
            Notification notification = new Jallavik.Cms.Framework.Notifications.Notification();
            notification.Send(activity);
        }

        [WebMethod]
        public void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail)
        {
            ObjectFactory.GetNotification().ProcessActivityReply(activityGuid, reply, fromEmail);
        }

        /// <summary>
        /// A separate web method name is used because ASMX cannot expose overloaded methods under
        /// one name without a MessageName.
        /// </summary>
        [WebMethod]
        public void ProcessActivityReplyAttachment(Guid activityGuid, string reply, string fromEmail, byte[] document, string documentName)
        {
            ObjectFactory.GetNotification().ProcessActivityReply(activityGuid, reply, fromEmail, document, documentName);
        }

        [WebMethod]
        public void ProcessGroupEmail(long communityGroupId, string message, string fromEmail)
        {
            ObjectFactory.GetNotification().ProcessGroupEmail(communityGroupId, message, fromEmail);
        }

        [WebMethod]
        public void ProcessGroupEmailAttachment(long communityGroupId, string message, string fromEmail, byte[] document, string documentName)
        {
            ObjectFactory.GetNotification().ProcessGroupEmail(communityGroupId, message, fromEmail, document, documentName);
        }
    }
}

using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.ToDo;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>The notification agent that App.config's notificationAgent section names; keeps what it is sent.</summary>
    public class TestNotificationAgent : NotificationAgent
    {
        /// <summary>
        /// The list is static, so the agent instance the notification system creates and the test
        /// read the same list.
        /// </summary>
        public static readonly List<NotificationMessageData> Sent = new List<NotificationMessageData>();

        public override NotificationAgentSettingsData GetAgentSettings()
        {
            // The agent has no settings to offer, so it returns null.
            return null;
        }

        public override void Send(NotificationMessageData message)
        {
            Sent.Add(message);
        }
    }

    public class MessagingTests
    {
        [Fact]
        public void AMessageTypeOffersTheTokensOfItsTemplateDataAndTheSystemOnesUnlessItIsSystemOnly()
        {
            var messageType = new CmsMessageType();

            // A normal message type offers its system tokens first, followed by those of its
            // template data.
            var blogComment = messageType.GetTokenList((long)EkEnumeration.EmailMessageTypes.NewBlogComment);
            // Index 0 proves that the system tokens lead the list.
            Assert.Equal("@System.SiteUrl@", blogComment[0]);
            Assert.Contains("@BlogComment.Id@", blogComment);
            Assert.Contains("@CommunityGroup.Name@", blogComment);
            Assert.Contains("@SubjectUser.DisplayName@", blogComment);

            // The system-only variant keeps the blog comment tokens but drops the system and
            // subject-user tokens.
            var systemOnly = messageType.GetTokenList((long)EkEnumeration.EmailMessageTypes.NewBlogCommentSystemOnly);
            Assert.Contains("@BlogComment.Message@", systemOnly);
            Assert.DoesNotContain("@System.SiteUrl@", systemOnly);
            Assert.DoesNotContain("@SubjectUser.Id@", systemOnly);

            // The reset password request type offers no tokens at all.
            Assert.Empty(messageType.GetTokenList((long)EkEnumeration.EmailMessageTypes.ResetPasswordRequest));
        }

        [Fact]
        public void ANotificationGoesToTheAgentItsUserChoseAndNoneWhenThatAgentIsNotConfigured()
        {
            var notification = new Notification(new EkRequestInformation());
            // "TestAgent" is the name App.config gives this agent, so this message must reach it.
            var message = new NotificationMessageData("<p>Hi</p>", "Hi", "Hello", new UserNotificationData { AgentName = "TestAgent" });
            // "Fax" names no configured agent, so Send must drop this message without throwing.
            var astray = new NotificationMessageData("<p>Hi</p>", "Hi", "Hello", new UserNotificationData { AgentName = "Fax" });

            notification.Send(message);
            notification.Send(astray);

            // Single fails unless exactly one message arrived, and Same requires that very
            // instance rather than an equal copy.
            Assert.Same(message, Assert.Single(TestNotificationAgent.Sent));
        }

        [Fact]
        public void ATodoItemWhoseTitleIsTooLongIsRefusedBeforeItIsStored()
        {
            var todoItem = new TodoItem(new EkRequestInformation());

            // 201 characters is one past the 200 limit that the expected message states.
            var error = Assert.Throws<CmsException>(() => todoItem.Add(new TodoItemData { Title = new string('t', 201), Description = "d" }));

            Assert.Contains("Title is required and has a maximum length of 200.", error.Message);
        }
    }
}

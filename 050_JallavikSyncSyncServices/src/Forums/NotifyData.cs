using System;

namespace Jallavik.Sync.SyncServices.Forums
{
    /// <summary>A default notification message: its subject and text, with the placeholders that ForumNotificationService fills in.</summary>
    public class NotifyMessageData
    {
        public long ID { get; set; }
        public string Title { get; set; }
        public string Text { get; set; }
        public string Subject { get; set; }
        public int LanguageID { get; set; }
        public int MessageType { get; set; }
    }

    /// <summary>The forum post a notification is about.</summary>
    public class NotifyForumData
    {
        public long ID { get; set; }
        public long UserID { get; set; }
        public long TopicID { get; set; }
        public string MessageText { get; set; }
        public DateTime MessageDate { get; set; }
        public string CommentDisplayName { get; set; }
        public string MessageIPAddress { get; set; }
        public string FileName { get; set; }
        public string TopicTitle { get; set; }
        public string URL { get; set; }
    }

    /// <summary>A user who watches the forum, to be notified.</summary>
    public class NotifyUserData
    {
        public long ID { get; set; }
        public string UserName { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string DisplayName { get; set; }
        public string EmailAddress { get; set; }
    }
}

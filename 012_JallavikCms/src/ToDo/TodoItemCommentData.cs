using System;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.ToDo
{
    /// <summary>
    /// This class holds TODO item comment information.
    /// </summary>
    [Serializable()]
    public class TodoItemCommentData : CmsData<TodoItemCommentData>
    {
        private long _id;
        private long _userId;
        /// <summary>
        /// Username and Avatar start as empty strings, but Message starts null, so a new comment
        /// has no text until one is assigned.
        /// </summary>
        private string _username = String.Empty;
        private string _avatar = String.Empty;
        /// <summary>
        /// DateTime.MinValue until set. Nothing here fills in the creation time.
        /// </summary>
        private DateTime _timestamp;
        private string _message;
        private long _todoItemId;
        
        public TodoItemCommentData()
        {
        }

        /// <summary>
        /// This constructor does not enforce entity validation rules.
        /// </summary>
        public TodoItemCommentData(long id, long userId, string username, string avatar, DateTime timestamp, string message,
                                   long todoItemId)
        {
            Id = id;
            UserId = userId;
            Username = username;
            Avatar = avatar;
            Timestamp = timestamp;
            Message = message;
            TodoItemId = todoItemId;
        }

        /// <summary>
        /// Gets or sets the ID of the comment.
        /// </summary>
        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Gets or sets the ID of the user who created the comment.
        /// </summary>
        public long UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }

        /// <summary>
        /// Gets or sets the username of the user who created the comment.
        /// </summary>
        [StringLengthValidator(0, 200,
            MessageTemplate = "Username should not exceed a maximum length of 200 characters.")]
        public string Username
        {
            get { return _username; }
            // The length limits on Username, Avatar and Message are checked only when the
            // Validation Application Block runs, never by these setters or the constructor.
            set { _username = value; }
        }

        /// <summary>
        /// Gets or sets the user's avatar.
        /// </summary>
        [StringLengthValidator(0, 255,
            MessageTemplate = "Avatar should not exceed a maximum length of 255 characters.")]
        public string Avatar
        {
            get { return _avatar; }
            set { _avatar = value; }
        }

        /// <summary>
        /// Gets or sets the date/time the comment was created.
        /// </summary>
        public DateTime Timestamp
        {
            get { return _timestamp; }
            set { _timestamp = value; }
        }

        /// <summary>
        /// Gets or sets the text of the comment.
        /// </summary>
        [StringLengthValidator(0, 200,
            MessageTemplate = "Message is required and has a maximum length of 200 characters.")]
        public string Message
        {
            get { return _message; }
            set { _message = value; }
        }

        /// <summary>
        /// Gets or sets the ID of the associated TODO item.
        /// </summary>
        public long TodoItemId
        {
            get { return _todoItemId; }
            set { _todoItemId = value; }
        }
    }
}

using System;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.ToDo
{
    /// <summary>
    /// This class holds a TODO item's assignment information.
    /// </summary>
    [Serializable()]
    public class TodoAssignmentData
    {
        private long _userId;
        /// <summary>
        /// Null until set. The default constructor leaves UserId at 0 and UserName null.
        /// </summary>
        private string _userName;

        public TodoAssignmentData()
        { }

        /// <summary>
        /// This constructor does not enforce entity validation rules.
        /// </summary>
        public TodoAssignmentData(long userId, string userName)
        {
            UserId = userId;
            UserName = userName;
        }

        /// <summary>
        /// Gets or sets the assigned user's ID.
        /// </summary>
        public long UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }

        /// <summary>
        /// Gets or sets the assigned user's name.
        /// </summary>
        [StringLengthValidator(0, 200,
            MessageTemplate = "User name is required and has a maximum length of 200 characters.")]
        public string UserName
        {
            get { return _userName; }
            // Assignment never checks length. The 200-character limit applies only when the
            // Validation Application Block validates the object.
            set { _userName = value; }
        }
    }
}

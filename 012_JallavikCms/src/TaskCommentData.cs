using System;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms
{
    /// <summary>
    /// Represents a comments that is attached to a task.
    /// </summary>
    [Serializable()]
    public class TaskCommentData : CmsData<TaskCommentData>
    {
        #region Variables

        private string m_strTaskComment;
        private long m_intTaskId;
        private long m_intTaskCommentId;
        private long m_intUserId;
        private DateTime m_dtCommentedDate;
        private DateTime m_dtCommentUpdatedDate;

        #endregion
        #region Properties

        /// <summary>
        /// The Task Comment.
        /// </summary>
        [StringLengthValidator(1, 2000, MessageTemplate = "TaskComment is required and has a maximum length of 2000.")]
        public string TaskComment
        {
            get
            {
                return (this.m_strTaskComment);
            }
            set
            {
                this.m_strTaskComment = value;
            }
        }

        /// <summary>
        /// The Task Identifier.
        /// </summary>
        [NotNullValidator(MessageTemplate="TaskId is required.")]
        public long TaskId
        {
            get
            {
                return (m_intTaskId);
            }
            set
            {
                m_intTaskId = value;
            }
        }

        /// <summary>
        /// The Task Comment Identifier.
        /// </summary>
        public override long Id
        {
            get
            {
                return (m_intTaskCommentId);
            }
            set
            {
                m_intTaskCommentId = value;
            }
        }

        /// <summary>
        /// The commented user identifier
        /// </summary>
        [NotNullValidator(MessageTemplate = "UserId is required.")]
        public long UserId
        {
            get
            {
                return (m_intUserId);
            }
            set
            {
                m_intUserId = value;
            }
        }

        /// <summary>
        /// The date that the task comment was added.
        /// </summary>
        public DateTime Commenteddate
        {
            get
            {
                return (m_dtCommentedDate);
            }
            set
            {
                m_dtCommentedDate = value;
            }
        }

        /// <summary>
        /// The last updated date of the task comment.
        /// </summary>
        public DateTime CommentUpdateddate
        {
            get
            {
                return (m_dtCommentUpdatedDate);
            }
            set
            {
                m_dtCommentUpdatedDate = value;
            }
        }

        #endregion
    }
}

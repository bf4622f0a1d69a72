using System;
using System.Xml.Serialization;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms
{
    /// <summary>
    /// Represents a task.
    /// </summary>
    [Serializable]
    public class TaskData : CmsData<TaskData>
    {
        /// <summary>
        /// Backing fields for the task; fields without an initializer start at 0 or null, so unset
        /// ids read as 0 rather than -1.
        /// </summary>
        private string m_strTaskTitle;
        private long m_nCreatedByUserID;
        private long m_nAssignedByUserID;
        private string m_dStartDate;
        private string m_dDueDate;
        /// <summary>
        /// Only the obsolete Status property reads or writes this; its int value is widened to long
        /// on set and narrowed back on get.
        /// </summary>
        private long m_nStatus;
        private string m_strDescription;
        private long m_nTaskID;
        private string m_dDateCreated;
        private string m_dDisplayDateCreated;
        private string m_dDateModified;
        private string m_dDisplayDateModified;
        private string m_strContentTitle;
        private string m_strCreatedByUser;
        private string m_strAssignedToUser;
        private string m_strAssignedByUser;
        private string m_strAssignedToUserGroup;
        private string m_strLastComment;
        private long m_LastCommentUserID;
        private int m_nLanguageID;
        private string m_strLanguage;
        private int m_nContentLanguageID;
        private UserData m_userinfo;
        private long m_lngTaskTypeID;
        private bool m_bImpersonateUser;
        /// <summary>
        /// Id of assignee.
        /// </summary>
        private long m_nAssignedToUserID = -1;
        /// <summary>
        /// User group of the assignee.
        /// </summary>
        private long m_nAssignToUserGroupID = -1;
        /// <summary>
        /// State of the task. <see cref="EkEnumeration.TaskState"/>
        /// </summary>
        private EkEnumeration.TaskState m_nState = (EkEnumeration.TaskState)1;
        /// <summary>
        /// The Id of content being propagated.
        /// </summary>
        private long m_nContentID = -1;
        /// <summary>
        /// Priority of the task <see cref="EkEnumeration.TaskPriority"/>
        /// </summary>
        private EkEnumeration.TaskPriority m_nPriority = EkEnumeration.TaskPriority.Normal;
        /// <summary>
        /// Type of content being propagated - content, folder, and other type options are enumerated here
        /// <see cref="EkEnumeration.CMSContentType"/>
        /// </summary>
        private EkEnumeration.CMSContentType m_nContentType = EkEnumeration.CMSContentType.Content;
        /// <summary>
        /// Display name on the comment - not updated in the database - used for one time use only
        /// </summary>
        private string m_strCommentDisplayName = "";
        /// <summary>
        /// Email name on the comment - not updated in the database - used for one time use only
        /// </summary>
        private string m_strCommentEmail = "";
        /// <summary>
        /// URI on the comment - not updated in the database - used for one time use only
        /// </summary>
        private string m_strCommentUri = "";
        /// <summary>
        /// ParentID and FolderId default to -1, matching the other id fields that use -1 for "not
        /// set".
        /// </summary>
        private long m_parentid = -1;
        private long m_folderId = -1;

        /// <summary>
        /// Title of the task - required field
        /// </summary>
        public string TaskTitle
        {
            get { return m_strTaskTitle; }
            set { m_strTaskTitle = value; }
        }
        /// <summary>
        /// Id of assignee who should be notified of the task - required field
        /// </summary>
        public long AssignedToUserID
        {
            get { return m_nAssignedToUserID; }
            set { m_nAssignedToUserID = value; }
        }
        /// <summary>
        /// Group of users who should be notified of the task
        /// </summary>
        public long AssignToUserGroupID
        {
            get { return m_nAssignToUserGroupID; }
            set { m_nAssignToUserGroupID = value; }
        }

        /// <summary>
        /// Id of the individual assigning the task - required field
        /// </summary>
        [Obsolete("Deprecated in version 8.5. Use AssignorUserId property instead")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public string AssignedByUserID
        {
            // Reads and writes the same field as AssignorUserId, so both properties always agree.
            get { return m_nAssignedByUserID.ToString(); }
            // TryParse leaves 0 in the field when the text is null or not a number, so a bad value
            // silently clears the assignor and Validate then reports it missing.
            set { long.TryParse(value, out m_nAssignedByUserID); }
        }

        /// <summary>
        /// Id of the individual assigning the task - required field
        /// </summary>
        public long AssignorUserId
        {
            get { return m_nAssignedByUserID; }
            set { m_nAssignedByUserID = value; }
        }

        /// <summary>
        /// Suggested date to start task
        /// </summary>
        public string StartDate
        {
            get { return m_dStartDate; }
            set { m_dStartDate = value; }
        }
        /// <summary>
        /// Date task is due
        /// </summary>
        public string DueDate
        {
            get { return m_dDueDate; }
            set { m_dDueDate = value; }
        }
        /// <summary>
        /// State of the task. Enumeration declared in EkEnumeration.cs
        /// </summary>
        public string State
        {
            get
            {
                // Returns the numeric value of the state, not its name; a new task reads "1"
                // because of the field's initializer.
                return ((int)m_nState).ToString();
            }
            // Enum.Parse accepts either a member name or a numeric string, such as "1"; null
            // throws ArgumentNullException and unknown names throw ArgumentException. A number
            // with no matching member is still accepted and stored.
            set { m_nState = (EkEnumeration.TaskState)(System.Enum.Parse(typeof(EkEnumeration.TaskState), value)); }
        }

        /// <summary>
        /// Id of content being propagated - not required
        /// </summary>
        public long ContentID
        {
            get { return m_nContentID; }
            set { m_nContentID = value; }
        }

        [Obsolete]
        public int Status
        {
            get
            {
                // The cast truncates any stored value outside the int range; the setter only ever
                // stores int values, so the round trip is exact.
                return (int)m_nStatus;
            }
            set
            {
                m_nStatus = value;
            }
        }

        /// <summary>
        /// Priority of the task - enumeration declared in EkEnumeration.cs
        /// </summary>
        public EkEnumeration.TaskPriority Priority
        {
            get { return m_nPriority; }
            set { m_nPriority = value; }
        }
        /// <summary>
        /// Task's description
        /// </summary>
        public string Description
        {
            get { return m_strDescription; }
            set { m_strDescription = value; }
        }
        /// <summary>
        /// Id assigned to task in database
        /// </summary>
        public override long Id { get { return m_nTaskID; } set { m_nTaskID = value; } }

        /// <summary>
        /// Id assigned to task in database
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use Id.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public long TaskID
        {
            // Shares m_nTaskID with Id, so setting either changes both.
            get { return m_nTaskID; }
            set { m_nTaskID = value; }
        }

        /// <summary>
        /// Date task - Use to string formatting function to modify appearance
        /// </summary>
        public string DateCreated
        {
            get { return m_dDateCreated; }
            set { m_dDateCreated = value; }

        }
        /// <summary>
        /// DateTime task - date/time task was created in format using the site's user interface culture
        /// </summary>
        public string DisplayDateCreated
        {
            get { return m_dDisplayDateCreated; }
            set { m_dDisplayDateCreated = value; }
        }
        /// <summary>
        /// Task date modified - Use to string formatting function to modify appearance
        /// </summary>
        public string DateModified
        {
            get { return m_dDateModified; }
            set { m_dDateModified = value; }
        }

        /// <summary>
        /// DateTime task was last edited - in format using the site's user interface culture
        /// </summary>
        public string DisplayDateModified
        {
            get { return m_dDisplayDateModified; }
            set { m_dDisplayDateModified = value; }
        }

        /// <summary>
        /// Title of content (content or folder)
        /// </summary>
        public string ContentTitle
        {
            get { return m_strContentTitle; }
            set { m_strContentTitle = value; }
        }

        /// <summary>
        /// Full name (or userid if name is not available) of individual who is assigned the task
        /// </summary>
        public string AssignedToUser
        {
            get { return m_strAssignedToUser; }
            set { m_strAssignedToUser = value; }
        }
        /// <summary>
        /// User group assigned the task
        /// </summary>
        public string AssignedToUserGroup
        {
            get { return m_strAssignedToUserGroup; }
            set { m_strAssignedToUserGroup = value; }
        }
        /// <summary>
        /// Userid of individual who assigned the task
        /// </summary>
        public string Assignor
        {
            get { return m_strAssignedByUser; }
            set { m_strAssignedByUser = value; }
        }
        /// <summary>
        /// Userid of individual who assigned the task
        /// </summary>
        [Obsolete("Deprecated in 8.5. Use Assignor.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public string AssignedByUser
        {
            // Shares the backing field with Assignor.
            get { return m_strAssignedByUser; }
            set { m_strAssignedByUser = value; }
        }

        public string LastComment
        {
            get { return m_strLastComment; }
            set { m_strLastComment = value; }
        }
        public long LastCommentUserID
        {
            get { return m_LastCommentUserID; }
            set { m_LastCommentUserID = value; }
        }
        /// <summary>
        /// Id of task creator (who may or may not be the same as the assignedByUserID)
        /// </summary>
        public long CreatedByUserID
        {
            get { return m_nCreatedByUserID; }
            set { m_nCreatedByUserID = value; }
        }
        /// <summary>
        /// Userid of individual who created task
        /// </summary>
        public string CreatedByUser
        {
            get { return m_strCreatedByUser; }
            set { m_strCreatedByUser = value; }
        }
        public int LanguageID
        {
            get { return m_nLanguageID; }
            set { m_nLanguageID = value; }
        }
        public string Language
        {
            get { return m_strLanguage; }
            set { m_strLanguage = value; }
        }
        public int ContentLanguage
        {
            get { return m_nContentLanguageID; }
            set { m_nContentLanguageID = value; }
        }
        public EkEnumeration.CMSContentType ContentType
        {
            get { return m_nContentType; }
            set { m_nContentType = value; }
        }
        public long TaskTypeID
        {
            get { return m_lngTaskTypeID; }
            set { m_lngTaskTypeID = value; }
        }
        public bool ImpersonateUser
        {
            get { return m_bImpersonateUser; }
            set { m_bImpersonateUser = value; }
        }
        public string CommentDisplayName
        {
            get { return m_strCommentDisplayName; }
            set { m_strCommentDisplayName = value; }
        }
        public string CommentEmail
        {
            get { return m_strCommentEmail; }
            set { m_strCommentEmail = value; }
        }
        public string CommentURI
        {
            get { return m_strCommentUri; }
            set { m_strCommentUri = value; }
        }
        public long ParentID
        {
            get { return m_parentid; }
            set { m_parentid = value; }
        }
        public UserData UserInfo
        {
            get { return m_userinfo; }
            set { m_userinfo = value; }
        }
        public long FolderId
        {
            get { return m_folderId; }
            set { m_folderId = value; }
        }
        /// <summary>
        /// Collects every failure instead of stopping at the first, so a caller sees all missing
        /// fields at once.
        /// </summary>
        public override ValidationResults Validate()
        {
            ValidationResults validationResults = new ValidationResults();
            // Validate Content ID INt > 0
            if (ContentID <= 0)
            {
                // ContentID defaults to -1, so a task built without setting it always fails here.
                validationResults.AddResult(new ValidationResult(GetMessage("Content Id required"), this, null, null, null));
            }
            // Validate TaskData.AssignorUserID INt > 0
            if (AssignorUserId == 0)
            {
                validationResults.AddResult(new ValidationResult("TaskData.AssignorUserId is required - this is the Id of the user assigning the task", this, null, null, null));
            }
            // Validate Title
            if (string.IsNullOrEmpty(TaskTitle))
            {
                validationResults.AddResult(new ValidationResult(GetMessage("task title required"), this, null, null, null));
            }
            
            // An empty result set means the task passed all three checks.
            return validationResults;
        }
    }
}

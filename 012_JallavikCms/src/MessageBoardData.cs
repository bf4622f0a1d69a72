/*
 * Represents one message board post together with the author details and permission flags that
 * travel with it. It derives from CmsData parameterised on itself and overrides Id, which shares
 * its backing field with the MessageId property, so either name reads and writes the same value.
 * Most properties store what they are given; HasReplies and HasPendingReplies are read-only and
 * are computed from the reply counters on every read.
 */
using System;
using Jallavik.Cms.Common;
using System.ComponentModel;

namespace Jallavik.Cms
{
    [Serializable()]
    public class MessageBoardData : CmsData<MessageBoardData>
    {
        /// <summary>
        /// The single backing field for both Id and MessageId.
        /// </summary>
        private long m_MessageId;
        /// <summary>
        /// ObjectId is read together with ObjectType, an entry of the MessageBoardObjectType
        /// enumeration; the class does not check that the two agree.
        /// </summary>
        private long m_ObjectId;
        private Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType m_Objecttype;
        private long m_UserId;
        /// <summary>
        /// Neither date has an initializer, so both read DateTime.MinValue until set.
        /// </summary>
        private DateTime m_DateCreated;
        private DateTime m_DateModified;
        /// <summary>
        /// Every text field here starts as an empty string rather than null, so a freshly
        /// constructed instance returns "" for the message text and for each user field.
        /// </summary>
        private string m_MessageText = "";
        private int m_LanguageId;
        private string m_UserFirstName = "";
        private string m_UserLastname = "";
        private string m_UserName = "";        
        private string m_UserAvatar = "";
        private string m_DisplayName = "";
        private string m_DisplayUserName = "";
        private string m_UserEmailAddress = "";
        private string m_Status = "";
        /// <summary>
        /// The permission flags start false and are only stored; nothing here derives them from
        /// UserRole or IsModerated.
        /// </summary>
        private bool m_AllowDelete;
        private bool m_AllowApproval;
        private int m_ReplyCount;
        private bool m_IsModerated;
        private bool m_AllowModeration;
        /// <summary>
        /// Initialised to string.Empty, matching the other text fields.
        /// </summary>
        private string m_UserRole = string.Empty;
        private int m_PendingReplies;
        private long m_SiteId;

        /// <summary>
        /// Overrides the base Id and reads the same field as MessageId: setting Id to 42 makes
        /// MessageId read 42 as well.
        /// </summary>
        public override long Id
        {
            get
            {
                return this.m_MessageId;
            }
            set
            {
                this.m_MessageId = value;
            }
        }

        /// <summary>
        /// Hidden from editor listings and flagged obsolete, but it still reads and writes
        /// m_MessageId, so existing callers keep working and stay in step with Id.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Id.")]
        public long MessageId
        {
            get
            {
                return this.m_MessageId;
            }
            set
            {
                this.m_MessageId = value;
            }
        }

        public long ObjectId
        {
            get
            {
                return this.m_ObjectId;
            }
            set
            {
                this.m_ObjectId = value;
            }
        }

        public Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType ObjectType
        {
            get
            {
                return this.m_Objecttype;
            }
            set
            {
                this.m_Objecttype = value;
            }
        }    

        public long UserId
        {
            get
            {
                return this.m_UserId;
            }
            set
            {
                this.m_UserId = value;
            }
        }

        public DateTime DateCreated
        {
            get
            {
                return this.m_DateCreated;
            }
            set
            {
                this.m_DateCreated = value;
            }
        }

        public DateTime DateModified
        {
            get
            {
                return this.m_DateModified;
            }
            set
            {
                this.m_DateModified = value;
            }
        }

        public string MessageText
        {
            get
            {
                return this.m_MessageText;
            }
            set
            {
                this.m_MessageText = value;
            }
        }

        public int LanguageId
        {
            get
            {
                return this.m_LanguageId;
            }
            set
            {
                this.m_LanguageId = value;
            }
        }

        public string UserFirstName
        {
            get
            {
                return this.m_UserFirstName;
            }
            set
            {
                this.m_UserFirstName = value;
            }
        }

        public string UserLastname
        {
            get
            {
                return this.m_UserLastname;
            }
            set
            {
                this.m_UserLastname = value;
            }
        }

        public string UserName
        {
            get
            {
                return this.m_UserName;
            }
            set
            {
                this.m_UserName = value;
            }
        }

        public string UserAvatar
        {
            get
            {
                return this.m_UserAvatar;
            }
            set
            {
                this.m_UserAvatar = value;
            }
        }

        public string DisplayName
        {
            get
            {
                return this.m_DisplayName;
            }
            set
            {
                this.m_DisplayName = value;
            }
        }

        public string DisplayUserName
        {
            get
            {
                return this.m_DisplayUserName;
            }
            set
            {
                this.m_DisplayUserName = value;
            }
        }

        public string UserEmailAddress
        {
            get
            {
                return this.m_UserEmailAddress;
            }
            set
            {
                this.m_UserEmailAddress = value;
            }
        }

        /// <summary>
        /// Status is free text rather than an enumeration, so any string a caller sets is returned
        /// unchanged.
        /// </summary>
        public string Status
        {
            get
            {
                return this.m_Status;
            }
            set
            {
                this.m_Status = value;
            }
        }

        public bool AllowDelete
        {
            get
            {
                return this.m_AllowDelete;
            }
            set
            {
                this.m_AllowDelete = value;
            }
        }

        public bool AllowApproval
        {
            get
            {
                return this.m_AllowApproval;
            }
            set
            {
                this.m_AllowApproval = value;
            }
        }

        /// <summary>
        /// Stored as given; only the HasReplies getter reads it.
        /// </summary>
        public int ReplyCount
        {
            get
            {
                return this.m_ReplyCount;
            }
            set
            {
                this.m_ReplyCount = value;
            }
        }

        /// <summary>
        /// Derived on each read rather than stored: true only when ReplyCount is above zero, so a
        /// count of 0 or any negative value gives false, and there is no setter.
        /// </summary>
        public bool HasReplies
        {
            get
            {
               if(this.m_ReplyCount>0)
               {
                   return true;
               }
               return false;
            }
        }

        /// <summary>
        /// IsModerated and AllowModeration are separate flags; setting one does not change the
        /// other.
        /// </summary>
        public bool IsModerated
        {
            get
            {
                return this.m_IsModerated;
            }
            set
            {
                this.m_IsModerated = value;
            }
        }

        public bool AllowModeration
        {
            get
            {
                return this.m_AllowModeration;
            }
            set
            {
                this.m_AllowModeration = value;
            }
        }

        public string UserRole
        {
            get
            {
                return this.m_UserRole;
            }
            set
            {
                this.m_UserRole = value;
            }
        }

        public int PendingReplies
        {
            get
            {
                return this.m_PendingReplies;
            }
            set
            {
                this.m_PendingReplies = value;
            }
        }

        /// <summary>
        /// The same rule as HasReplies applied to PendingReplies: 3 gives true, while 0 gives
        /// false.
        /// </summary>
        public bool HasPendingReplies
        {
            get
            {
                if (this.m_PendingReplies > 0)
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// SiteId has no initializer and reads 0 until set.
        /// </summary>
        public long SiteId
        {
            get
            {
                return this.m_SiteId;
            }
            set
            {
                this.m_SiteId = value;
            }
        }
    }
}

/*
 * Extends the base user identity with account state (login attempts, deleted flag, password-change
 * date), session and language settings, preferences, rank, external authentication fields and a
 * list of custom properties. Most members are field-backed properties; the logic sits in
 * IsAccountLocked, which compares a request's attempt count with the stored one, PasswordExpired,
 * which ages the last password change, and the AuthenticationToken getter, which blanks the token
 * once its expiry passes. The obsolete attribute members forward to the same list as
 * CustomProperties, so old and new access paths see the same entries. Validate adds no checks and
 * returns the base result.
 */
using Jallavik.Cms.Common;
using System;
using System.ComponentModel;
using System.Data;
namespace Jallavik.Cms
{
    [Serializable]
    public class UserData : UserBaseData, CMSObject
    {
        #region Memebers

        private DataSet m_dsUser;

        private object m_Result;

        private UserPreferenceData m_objUserPreference;

        private bool m_bDisableMessaging;

        private bool m_bMemberShip;

        private object m_objLegacyData;

        private string m_strMethodName = "";

        private string m_strEditorOption = "";

        private bool m_bAcceptedTerms;

        private string m_strLanguage = "";

        private string m_strPath = "";

        private string m_AuthGuid = "";

        private string m_strLoginIdentification = "";

        private long m_intGroupId = 0;

        private int m_intLanguage;

        private string m_strSignature = "";
        
        /// <summary>
        /// Stored attempt count, compared in IsAccountLocked against the request's count; starts at
        /// 0.
        /// </summary>
        private short m_iLoginAttempts = 0;
        private string m_strAdUserName = "";
        private string m_strGroupName = "";
        /// <summary>
        /// Creation and last-login dates are held as strings, not DateTime, so their format is
        /// whatever the caller assigned.
        /// </summary>
        private string m_dtDateCreated = "";
        private string m_dtDateLastLogin = "";
        /// <summary>
        /// MinValue marks a password change date that was never set; PasswordExpired treats it as
        /// not expired.
        /// </summary>
        private DateTime m_dtDateLastPasswordChange = DateTime.MinValue;
        private bool m_bIsAccountLocked;
        private bool m_userIsDeleted;
        /// <summary>
        /// Each instance gets its own UserRank, so Rank is not null unless a caller assigns null.
        /// </summary>
        private UserRank m_urUserRank = new UserRank();


        #endregion
        #region Properties
        /// <summary>
        /// Defaults to Guid.Empty until assigned.
        /// </summary>
        public System.Guid SessionId { get; set; }
        public short LoginAttempts
        {
            get
            {
                return (this.m_iLoginAttempts);
            }
            set
            {
                this.m_iLoginAttempts = value;
            }
        }

        public string DateCreated
        {
            get { return (this.m_dtDateCreated); }
            set { this.m_dtDateCreated = value; }
        }

        /// <summary>
        /// Defaults to DateTime.MinValue; unlike DateCreated it is a DateTime, and the two are not
        /// kept in step here.
        /// </summary>
        public DateTime DateModified { get; set; }

        public string LastLoginDate
        {
            get { return (this.m_dtDateLastLogin); }
            set { this.m_dtDateLastLogin = value; }
        }

        public DateTime LastPasswordChangeDate { get { return (this.m_dtDateLastPasswordChange); } set { m_dtDateLastPasswordChange = value; } }
        
        public string Path
        {
            get { return (this.m_strPath); }
            set { this.m_strPath = value; }
        }


        [Obsolete("The AuthGuid property is no longer valid.")]
        public string AuthGuid
        {
            get { return (this.m_AuthGuid); }
            set { this.m_AuthGuid = value; }
        }

        public string Signature
        {
            get { return (this.m_strSignature); }
            set { this.m_strSignature = value; }
        }

        public bool AcceptedTerms
        {
            get { return (this.m_bAcceptedTerms); }
            set { this.m_bAcceptedTerms = value; }
        }

        #region IsDeleted
        public bool IsDeleted
        {
            get { return this.m_userIsDeleted; }
            set { this.m_userIsDeleted = value; }
        }
        #endregion

        /// <remarks/>
        public UserPreferenceData UserPreference
        {
            get
            {
                return this.m_objUserPreference;
            }
            set
            {
                this.m_objUserPreference = value;
            }
        }

        /// <remarks/>
        public bool IsMemberShip
        {
            get
            {
                return this.m_bMemberShip;
            }
            set
            {
                this.m_bMemberShip = value;
            }
        }

        /// <remarks/>
        public string LoginIdentification
        {
            get
            {
                return this.m_strLoginIdentification;
            }
            set
            {
                this.m_strLoginIdentification = value;
            }
        }

        /// <remarks/>
        public string LanguageName
        {
            get
            {
                return this.m_strLanguage;
            }
            set
            {
                this.m_strLanguage = value;
            }
        }

        /// <summary>
        /// LanguageId and LanguageName are stored separately; setting one does not update the
        /// other.
        /// </summary>
        public int LanguageId
        {
            get
            {
                return this.m_intLanguage;
            }
            set
            {
                this.m_intLanguage = value;
            }
        }

        /// <remarks/>
        public bool IsDisableMessage
        {
            get
            {
                return this.m_bDisableMessaging;
            }
            set
            {
                this.m_bDisableMessaging = value;
            }
        }

        /// <remarks/>
        public string EditorOption
        {
            get
            {
                return this.m_strEditorOption;
            }
            set
            {
                this.m_strEditorOption = value;
            }
        }

        [Obsolete("The AdUserName property is no longer valid.")]
        public string AdUserName
        {
            get { return (this.m_strAdUserName); }
            set { this.m_strAdUserName = value; }
        }

        [Obsolete("The GroupId property is no longer valid. To retrieve a list of groups this User belongs to use Jallavik.Cms.API.User.User.GetGroupsUserIsIn() function.")]
        public long GroupId
        {
            get { return (this.m_intGroupId); }
            set { this.m_intGroupId = value; }
        }

        [Obsolete("The GroupName property is no longer valid. To retrieve a list of groups this User belongs to use Jallavik.Cms.API.User.User.GetGroupsUserIsIn() function.")]
        public string GroupName
        {
            get { return (this.m_strGroupName); }
            set { this.m_strGroupName = value; }
        }

        [Obsolete("Deprecated in 8.5. Use CustomProperties")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public CustomAttributeList GetUserAttributes()
        {
            // Returns the same list as CustomProperties, through the obsolete GetCustomAtrributes.
            return this.GetCustomAtrributes();
        }

        /// <summary>
        /// Takes its answer from the request's attempt count against the stored count; a null
        /// reqInfo throws NullReferenceException.
        /// </summary>
        public bool IsAccountLocked(EkRequestInformation reqInfo)
        {
            // True only when the request value is positive and not above the stored count.
            // Example: request 3 with stored 3 or 5 gives true, stored 2 gives false, and a
            // request value of 0 gives false whatever is stored.
            if ((reqInfo.LoginAttempts > 0) && (reqInfo.LoginAttempts <= this.m_iLoginAttempts))
            {
                return (true);
            }
            else
            {
                return (false);
            }
        }
        public UserRank Rank
        {
            get { return (this.m_urUserRank); }
            set { this.m_urUserRank = value; }
        }

        public long AuthenticationTypeId { get; set; }
        public string AuthenticationUserId { get; set; }

        private string _authenticationToken;
        public string AuthenticationToken
        {
            get
            {
                // Reading past the expiry clears the stored field, not just the returned value, so
                // extending the expiry afterwards cannot bring the old token back. An unset expiry
                // is DateTime.MinValue, so a token set without an expiry always reads as empty.
                if (DateTime.UtcNow > this.AuthenticationTokenExpires)
                    _authenticationToken = string.Empty;

                return _authenticationToken;
            }
            set { _authenticationToken = value; }
        }

        /// <summary>
        /// Compared against DateTime.UtcNow, so it must be given in UTC; a local time would move
        /// the cutoff by the zone offset.
        /// </summary>
        public DateTime AuthenticationTokenExpires { get; set; }

        /// <summary>
        /// Backing list shared by CustomProperties and the obsolete attribute members below;
        /// replacing it through the setter redirects all of them.
        /// </summary>
        private CustomAttributeList _customAttributeList = new CustomAttributeList();
        public CustomAttributeList CustomProperties
        {
            get { return _customAttributeList; }
            set { _customAttributeList = value; }
        }

        [Obsolete("Deprecated in 8.5. Use CustomProperties[name]")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public CustomAttribute CustomAttribute(string sName)
        {
            return _customAttributeList.GetItemByName(sName);
        }

        [Obsolete("Deprecated in 8.5. Use CustomProperties[name]")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public CustomAttribute[] AttributeList
        {
            get { return (_customAttributeList.AttributeList); }
            set { _customAttributeList.AttributeList = value; }
        }

        [Obsolete("Deprecated in 8.5. Use CustomProperties.Add()")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Add(string sName)
        {
            _customAttributeList.Add(sName);
        }

        [Obsolete("Deprecated in 8.5. Use CustomProperties")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public CustomAttributeList GetCustomAtrributes()
        {
            return (this._customAttributeList);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Expired when the last change plus the period is at or before UtcNow, so the stored date
        /// must be UTC. Example: a change 90 days ago with a 90-day period gives true, with 91
        /// gives false; a period of 0 or less marks any set date expired. A period large enough to
        /// push the date past DateTime.MaxValue makes AddDays throw ArgumentOutOfRangeException.
        /// </summary>
        public bool PasswordExpired(int expirationPeriodInDays)
        {
            // if password change date is not set, consider the password not expired.
            if (this.m_dtDateLastPasswordChange == DateTime.MinValue)
            {
                return false;
            }

            // check to see if the difference between the change date and current date is greater than the threshold
            return this.m_dtDateLastPasswordChange.AddDays(expirationPeriodInDays) <= DateTime.UtcNow;
        }

        public override Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults Validate()
        {
            // User data is valid exactly when the four base name checks pass.
            return base.Validate();
        }
        #endregion
    }
}

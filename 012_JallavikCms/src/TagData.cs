namespace Jallavik.Cms
{
    using System;
    #region TagRequestData

    /// <summary>
    /// A Custom implementation of the TagRequestData class.  On construction, locale, page size etc, are all set to the default values.
    /// </summary>
    [Serializable]
    public class TagRequestData
    {


        #region Members
        private int languageId;
        private int pageSize;
        private int pageIndex;
        private TagTypes tagType;
        private TagOrderBy orderBy;
        private Common.EkEnumeration.OrderByDirection orderByDirection;
        #endregion

        #region Properties
        public int LanguageId
        {
            get { return this.languageId; }
            set { this.languageId = value; }
        }
        public int PageSize
        {
            get { return this.pageSize; }
            set { this.pageSize = value; }
        }
        public int PageIndex
        {
            get { return this.pageIndex; }
            set { this.pageIndex = value; }
        }
        public TagTypes TagTypes
        {
            get { return this.tagType; }
            set { this.tagType = value; }
        }
        public TagOrderBy OrderBy
        {
            get { return this.orderBy; }
            set { this.orderBy = value; }
        }
        /// <summary>
        /// Kept for older callers; it reads and writes the same field as OrderByDirection, so
        /// setting either one overwrites the other.
        /// </summary>
        [Obsolete("This property is no longer supported.  Use OrderByDirection to specify order direction.")]
        public bool OrderAscending
        {
            // True only for Ascending; any other direction value reads as false.
            get { return this.orderByDirection == Common.EkEnumeration.OrderByDirection.Ascending; }
            // False maps to Descending, so assigning this property can never leave any direction
            // other than these two.
            set { this.orderByDirection = value ? Common.EkEnumeration.OrderByDirection.Ascending : Common.EkEnumeration.OrderByDirection.Descending; }
        }
        public Common.EkEnumeration.OrderByDirection OrderByDirection
        {
            get { return this.orderByDirection; }
            set { this.orderByDirection = value; }
        }
        #endregion

        #region Constructors
        public TagRequestData()
        {
            // Every instance starts from the same defaults, so a request built with the
            // parameterless constructor is usable without setting any property.
            this.SetDefaultValues();
        }
        #endregion

        #region Methods
        /// <summary>
        /// Virtual so a derived request can change the defaults; it runs from the base constructor,
        /// before any derived constructor body, so an override must not depend on fields the
        /// derived constructor sets.
        /// </summary>
        public virtual void SetDefaultValues()
        {
            
                // 1033 is the default language identifier; callers searching another language must
                // set LanguageId after construction.
                this.languageId = 1033;
            
                // A page size of zero is the default and is passed on unchanged; nothing in this
                // class treats it as a limit.
                this.pageSize = 0;
            
                // Page numbering starts at 1 here, not 0, so the first page is index 1.
                this.pageIndex = 1;
            
                this.tagType = TagTypes.All;
            
                this.orderBy = TagOrderBy.Text;
            
                this.orderByDirection = Common.EkEnumeration.OrderByDirection.Ascending;
            
        }
        #endregion        

    }
    #endregion TagRequestData

#if DEFINED_IN_042 // UserSearchData and UserSearchRequestData: 042 (Jallavik.Cms.Common) builds this copy
    #region UserSearchData

    /// <summary>
    /// Provides community user information.
    /// </summary>
    [Serializable]
    public class UserSearchData
    {

        #region Members
        /// <summary>
        /// Text fields start as empty strings rather than null, so callers can concatenate or
        /// compare them without null checks, until a setter stores null.
        /// </summary>
        protected string m_userName, m_displayName, m_firstName, m_lastName, m_avatar;
        protected long m_userId;
        protected string[] m_personalTags;
        protected string m_emailAddress;
        protected bool m_privateProfile;
        protected int m_isUserOrGroup;
        protected string m_city;
        protected string m_state;
        protected string m_country;
        protected string m_zipcode;
        protected double m_latitude;
        protected double m_longitude;
        protected string m_address;
        protected double m_distance;
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public UserSearchData()
        {
            // The chained assignment gives all eleven text fields the same empty-string starting
            // value.
            m_userName =
                m_displayName =
                m_firstName =
                m_lastName =
                m_avatar =
                m_city =
                m_state =
                m_country =
                m_zipcode =
                m_address =
                m_emailAddress =
                string.Empty;
            m_userId = 0;
            m_latitude =
                m_longitude =
                m_distance =
                0;
            // PersonalTags starts null, not an empty array, so readers must check for null before
            // enumerating.
            m_personalTags = null;
            // Profiles default to private; a search result only shows as public once
            // PrivateProfile is set to false.
            m_privateProfile = true;
            // Entries default to 1 in IsUserOrGroup; callers building results for the other kind
            // must set it explicitly.
            m_isUserOrGroup = 1;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the username.
        /// </summary>
        public string UserName
        {
            get { return m_userName; }
            set { m_userName = value; }
        }
        /// <summary>
        /// Gets or sets whether the entry is a user or a group.
        /// </summary>
        public int IsUserOrGroup
        {
            get { return m_isUserOrGroup; }
            set { m_isUserOrGroup = value; }
        }
        /// <summary>
        /// Gets or sets the display name.
        /// </summary>
        public string DisplayName
        {
            get { return m_displayName; }
            set { m_displayName = value; }
        }

        /// <summary>
        /// Gets or sets the user's first name.
        /// </summary>
        public string FirstName
        {
            get { return m_firstName; }
            set { m_firstName = value; }
        }

        /// <summary>
        /// Gets or sets the user's last name.
        /// </summary>
        public string LastName
        {
            get { return m_lastName; }
            set { m_lastName = value; }
        }

        /// <summary>
        /// Gets or sets the name of the avatar image file.
        /// </summary>
        public string Avatar
        {
            get { return m_avatar; }
            set { m_avatar = value; }
        }

        /// <summary>
        /// Gets or sets the user's ID.
        /// </summary>
        public long UserID
        {
            get { return m_userId; }
            set { m_userId = value; }
        }

        /// <summary>
        /// Gets or sets the special tags.
        /// </summary>
        public string[] PersonalTags
        {
            get { return m_personalTags; }
            set { m_personalTags = value; }
        }
        /// <summary>
        /// Gets or sets the city
        /// </summary>
        public string City
        {
            get { return m_city; }
            set { m_city = value; }
        }
        /// <summary>
        /// Gets or sets the state
        /// </summary>
        public string State
        {
            get { return m_state; }
            set { m_state = value; }
        }
        /// <summary>
        /// Gets or sets the country
        /// </summary>
        public string Country
        {
            get { return m_country; }
            set { m_country = value; }
        }
        /// <summary>
        /// Gets or sets the zipcode
        /// </summary>
        public string Zipcode
        {
            get { return m_zipcode; }
            set { m_zipcode = value; }
        }
        /// <summary>
        /// Gets or sets the latitude
        /// </summary>
        public double Latitude
        {
            get { return m_latitude; }
            set { m_latitude = value; }
        }
        /// <summary>
        /// Gets or sets the longitude
        /// </summary>
        public double Longitude
        {
            get { return m_longitude; }
            set { m_longitude = value; }
        }
        /// <summary>
        /// Gets or sets the distance between the locations
        /// </summary>
        public double Distance
        {
            get { return m_distance; }
            set { m_distance = value; }
        }
        /// <summary>
        /// Gets or sets the address
        /// </summary>
        public string Address
        {
            get { return m_address; }
            set { m_address = value; }
        }
        /// <summary>
        /// Gets or sets the email address
        /// </summary>
        public string EmailAddress
        {
            get { return m_emailAddress; }
            set { m_emailAddress = value; }
        }
        /// <summary>
        /// Gets or sets privacy setting
        /// </summary>
        public bool PrivateProfile
        {
            get { return m_privateProfile; }
            set { m_privateProfile = value; }
        }



        #endregion
    }
    #endregion UserSearchData

    #region UserSearchRequestData

    /// <summary>
    /// Parameters for requesting user information.
    /// </summary>
    [Serializable]
    public class UserSearchRequestData
    {

        #region Members
        /// <summary>
        /// Holds the request parameters only; how SearchText is matched depends on SearchType and
        /// is decided by the code that runs the search.
        /// </summary>
        protected Common.EkEnumeration.CommunityUserSearchType m_searchType;
        protected string m_searchText;
        protected string[] m_personalTags;
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public UserSearchRequestData()
        {
            // Defaults to searching by user name with empty text and no tags.
            m_searchType = Common.EkEnumeration.CommunityUserSearchType.byUserName;
            m_searchText = string.Empty;
            // Null, not an empty array, means no personal tags were given.
            m_personalTags = null;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the type of search to perform.
        /// </summary>
        public Common.EkEnumeration.CommunityUserSearchType SearchType
        {
            get { return m_searchType; }
            set { m_searchType = value; }
        }

        /// <summary>
        /// Gets or sets the search text to use with the search type.
        /// </summary>
        public string SearchText
        {
            get { return m_searchText; }
            set { m_searchText = value; }
        }

        /// <summary>
        /// Gets or sets the personal tags to search for.
        /// </summary>
        public string[] PersonalTags
        {
            get { return m_personalTags; }
            set { m_personalTags = value; }
        }
        #endregion
    }
    #endregion UserSearchRequestData
#endif
}

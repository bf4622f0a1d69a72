using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;


namespace Jallavik.Cms
{
#if DEFINED_IN_042 // BlogComment: 042 (Jallavik.Cms.Common) builds this copy
    #region BlogComment
    /// <summary>
    /// Provides the definition of a blog comment.
    /// </summary>
    [Serializable()]
    public class BlogComment
    {
        #region Members
        /// <summary>
        /// Zero ID means the comment has not been given an id yet.
        /// </summary>
        private long m_iCommentID = 0L;
        private DateTime m_dtDateCreated;
        private long m_iPostID;
        private long m_iUserID = 0L;
        private bool m_isPending = false;
        #endregion
        #region Properties
        /// <summary>
        /// Gets or sets the title of the comment.
        /// </summary>
        public string Title
        {
            get { return m_sTitle; }
            set { m_sTitle = value; }
        }
        
        /// <summary>
        /// Gets or sets the commenter's display name.
        /// </summary>
        public string DisplayName 
        {
            get { return m_sDisplayName; }
            set { m_sDisplayName = value; }
        }
        /// <summary>
        /// Gets or sets the commenter's email address.
        /// </summary>
        public string Email
        {
            get { return m_sEmail; }
            set { m_sEmail = value; }
        }
        /// <summary>
        /// Gets or sets the commenter's URI.
        /// </summary>
        public string URI
        {
            get { return m_sURI; }
            set { m_sURI = value; }
        }
        /// <summary>
        /// Gets or sets the text of the comment.
        /// </summary>
        public string Message
        {
            get { return m_sMessage; }
            set { m_sMessage = value; }
        }
        /// <summary>
        /// Gets the ID of the comment.
        /// </summary>
        public long ID
        {
            get { return m_iCommentID; }
            set { m_iCommentID = value; }
        }
        /// <summary>
        /// Gets the created date of the comment.
        /// </summary>
        public DateTime DateCreated
        {
            get
            {
                return m_dtDateCreated; 
            }
            set
            {
                m_dtDateCreated = value;
            }
        }
        /// <summary>
        /// Gets the ID of the posting the comment was created on.
        /// </summary>
        public long PostID
        {
            get { return m_iPostID; }
            set { m_iPostID = value; }
        }

        /// <summary>
        /// Gets the ID of the user who commented
        /// </summary>
        public long UserID
        {
            get { return this.m_iUserID; }
            set { this.m_iUserID = value; }
        }

        /// <summary>
        /// Gets whether the comment is pending approval or not
        /// </summary>
        public bool IsPending
        {
            get { return this.m_isPending; }
            set { this.m_isPending = value; }
        }


        /// <summary>
        /// Text fields start as empty strings so a new comment can be rendered without null checks.
        /// </summary>
        private string m_sDisplayName = "";
        private string m_sEmail = "";
        private string m_sURI = "";
        private string m_sMessage = "";
        private string m_sTitle = "";

        #endregion Properties
    }
    #endregion 
#endif
    #region BlogData
    /// <summary>
    /// Represents a blog.
    /// </summary>
    [Serializable()]
    public class BlogData : FolderData
    {
        #region Members
        private EkEnumeration.BlogVisibility m_eVisibility;
        private string m_sTitle = "";
        private string m_sTagline = "";
        /// <summary>
        /// Seven posts are shown by default.
        /// </summary>
        private int m_iPostsVisibile = 7;
        /// <summary>
        /// Comments start enabled, moderated and requiring sign-in, the strictest settings.
        /// </summary>
        private bool m_bEnableComments = true;
        private bool m_bModerateComments = true;
        private bool m_bRequireAuthentication = true;
        private string m_sNotifyURL = "";
        /// <summary>
        /// Arrays start empty rather than null, so a new blog can be enumerated safely.
        /// </summary>
        private string[] m_aCategories = new string[0];
        private BlogRoll m_brBlogRoll;
        private BlogPostData[] m_blogPosts = new BlogPostData[0];
        #endregion
        #region Properties
        /// <summary>
        /// Gets the blog's ID.
        /// </summary>
        public long BlogID
        {
            // The blog shares its id with the folder it extends; there is no separate blog id.
            get { return base.Id; }
        }
        /// <summary>
        /// Gets or sets the array of posts created for the blog.
        /// </summary>
        public BlogPostData[] Content
        {
            get
            {
                return m_blogPosts;
            }
            set
            {
                m_blogPosts = value;
            }
        }
        /// <summary>
        /// Gets whether the blog is private (User Only) or not
        /// 
        /// Use the base PrivateContent property instead
        /// </summary>
        public EkEnumeration.BlogVisibility Visibility
        {
            get
            {
                // The getter reads PrivateContent, not the stored field, so changing
                // PrivateContent on the base changes what Visibility returns.
                if (PrivateContent)
                {
                    return EkEnumeration.BlogVisibility.UserOnly;
                }
                else
                {
                    return EkEnumeration.BlogVisibility.Public;
                }
            }
            set
            {
                // The stored value is written but never read back; the getter only reports
                // UserOnly or Public.
                this.m_eVisibility = value;
                if (value == EkEnumeration.BlogVisibility.UserOnly)
                    this.PrivateContent = true;
                else
                    this.PrivateContent = false;
            }
        }
        /// <summary>
        /// Gets or sets the blog's title.
        /// </summary>
        public string Title
        {
            get { return m_sTitle; }
            set { m_sTitle = value; }
        }
        /// <summary>
        /// Gets or sets the blog's tagline.
        /// </summary>
        public string Tagline
        {
            get { return m_sTagline; }
            set { m_sTagline = value; }
        }
        /// <summary>
        /// Gets or sets the number of posts to display at a given time.
        /// </summary>
        public int PostsVisible
        {
            get { return m_iPostsVisibile; }
            set { m_iPostsVisibile = value; }
        }
        /// <summary>
        /// Gets or sets whether comments are enabled on the blog.
        /// </summary>
        public bool EnableComments
        {
            get { return m_bEnableComments; }
            set
            {
                // Turning comments off also clears moderation and the sign-in requirement; turning
                // them back on does not restore either, so both must be set again afterwards.
                if (!value)
                {
                    this.m_bModerateComments = false;
                    this.m_bRequireAuthentication = false;
                    this.m_bEnableComments = false;
                }
                else
                {
                    m_bEnableComments = value;
                }
            }
        }
        /// <summary>
        /// Gets or sets whether comments are moderated or not.
        /// </summary>
        public bool ModerateComments
        {
            get { return m_bModerateComments; }
            set { m_bModerateComments = value; }
        }
        /// <summary>
        /// Gets or sets whether the user must be authenticated to comment on the blog.
        /// </summary>
        public bool RequiresAuthentication
        {
            get { return m_bRequireAuthentication; }
            set { m_bRequireAuthentication = value; }
        }
        /// <summary>
        /// Gets or sets the notification URL used for blog pings.
        /// </summary>
        public string NotifyURL
        {
            get { return m_sNotifyURL; }
            set { m_sNotifyURL = value; }
        }
        /// <summary>
        /// Gets or sets the blog's tags.
        /// </summary>
        public string[]  Categories
        {
            get { return m_aCategories; }
            set { m_aCategories = value; }
        }
        /// <summary>
        /// Gets or sets the blog's blogroll.
        /// </summary>
        public BlogRoll BlogRoll
        {
            get { return m_brBlogRoll; }
            set { m_brBlogRoll =value; }
        }

        /// <summary>
        /// The date the blog is shown from (CommonApi.LoadBlog's start date); posts are picked
        /// against it.
        /// </summary>
        public DateTime CurrentDate { get; set; }

        /// <summary>
        /// Starts as an empty list. PostMonths and PostYears assume dates of the same month or year
        /// sit next to each other, as in a sorted list.
        /// </summary>
        private List<DateTime> _postDates = new List<DateTime>();
        public List<DateTime> PostDates
        {
            get { return _postDates; }
            set { _postDates = value; }
        }

        /// <summary>
        /// Gets a list of DateTime objects for the months the blog has posts under
        /// </summary>
        public List<DateTime> PostMonths
        {
            get
            {
                // Adds the first date seen in each run of same-month dates. Example: Jan 3, Jan
                // 20, Feb 1, Jan 9 gives Jan 3, Feb 1, Jan 9, so unsorted input can repeat a
                // month.
                List<DateTime> months = new List<DateTime>();
                DateTime firstPost = DateTime.MinValue;
                DateTime post = DateTime.MinValue;
                for (int i = 0; i < _postDates.Count; i++)
                {
                    post = _postDates[i];
                    // MinValue marks "no post seen yet"; a post dated exactly DateTime.MinValue is
                    // treated the same way and restarts the run.
                    if (firstPost == DateTime.MinValue)
                    {
                        firstPost = _postDates[i];
                        months.Add(_postDates[i]);
                    }
                    else if (firstPost.Year == post.Year && firstPost.Month == post.Month)
                    {
                        // Moving the reference date along each run keeps the comparison against
                        // the previous date, not the first of the run.
                        firstPost = _postDates[i];
                    }
                    else if (firstPost.Year != post.Year || firstPost.Month != post.Month)
                    {
                        firstPost = _postDates[i];
                        months.Add(_postDates[i]);
                    }
                }
                return months;
            }
        }

        /// <summary>
        /// Gets a list of DateTime objects for the years the blog has posts under
        /// </summary>
        public List<DateTime> PostYears
        {
            get
            {
                // Same run logic as PostMonths but by year only. Example: 2020, 2020, 2021 gives
                // the first 2020 date and the 2021 date.
                List<DateTime> years = new List<DateTime>();
                DateTime firstPost = DateTime.MinValue;
                DateTime post = DateTime.MinValue;
                for (int i = 0; i < _postDates.Count; i++)
                {
                    post = _postDates[i];
                    if (firstPost == DateTime.MinValue)
                    {
                        firstPost = _postDates[i];
                        years.Add(_postDates[i]);
                    }
                    else if (firstPost.Year == post.Year)
                    {
                        firstPost = _postDates[i];
                    }
                    else if (firstPost.Year != post.Year)
                    {
                        firstPost = _postDates[i];
                        years.Add(_postDates[i]);
                    }
                }
                return years;
            }
        }
        #endregion Properties
    }
    #endregion BlogData
    #region BlogPostData
    /// <summary>
    /// Represents information about a blog post.
    /// </summary>
    /// <remarks>Inherits from ContentBase because it holds content.</remarks>
    [Serializable()]
    public class BlogPostData : ContentBase
    {
        #region Members
        private string m_strackbackURL = "";
        private bool m_bPing;
        private string[] m_aCategories;
        private string m_stags = "";
        private long m_iTagsID;
        private long m_itrackbackID;
        private long m_ipingbackID;
        private long m_icatID;
        private string m_sHTML = "";
        private string m_sCreatorDisplayName = "";
        private string m_sCreatorFName = "";
        private string m_sCreatorLName = "";
        /// <summary>
        /// Unlike the blog's arrays, Comments and Categories start null.
        /// </summary>
        private BlogComment[] m_aComments;
        private long m_iPostID;
        #endregion
        #region Properties
        /// <summary>
        /// Gets or sets the trackback URL to use to notify the blog.
        /// </summary>
        public string TrackBackURL
        {
            get { return m_strackbackURL; }
            set { m_strackbackURL = value; }
        }

        /// <summary>
        /// Gets or sets the list of tags applied to the blog post.
        /// </summary>
        /// <remarks>Use Taxonomy functions to set this value</remarks>
        public string Tags
        {
            get { return m_stags; }
            set { m_stags = value; }
        }

        /// <summary>
        /// Gets or sets whether to enable pingback or not.
        /// </summary>
        public bool Pingback
        {
            get { return m_bPing; }
            set { m_bPing = value; }
        }
        /// <summary>
        /// Gets or sets the authorized categories for this blog post.
        /// </summary>
        public string[] Categories
        {
            get { return m_aCategories; }
            set { m_aCategories = value; }
        }
        /// <summary>
        /// Gets or sets the trackback URL ID value associated with the blog post.
        /// </summary>
        public long TrackBackURLID
        {
            get { return m_itrackbackID; }
            set { m_itrackbackID = value; }
        }
        /// <summary>
        /// Gets or sets the tags ID value associated with the blog post.
        /// </summary>
        public long TagsID
        {
            get { return m_iTagsID; }
            set { m_iTagsID = value; }
        }
        /// <summary>
        /// Gets or sets the pingback ID value associated with a blog post.
        /// </summary>
        public long PingBackID
        {
            get { return m_ipingbackID; }
            set { m_ipingbackID = value; }
        }
        /// <summary>
        /// Gets or sets the category ID associated with a blog post.
        /// </summary>
        public long CategoryID
        {
            get { return m_icatID; }
            set { m_icatID = value; }
        }
        /// <summary>
        /// Gets or sets the content of the blog post.
        /// </summary>
        public string Message
        {
            get { return m_sHTML; }
            set { m_sHTML = value; }
        }
        /// <summary>
        /// Gets or sets the array of comments associated with the blog post.
        /// </summary>
        public BlogComment[] Comments
        {
            get { return m_aComments; }
            set { m_aComments = value; }
        }
        /// <summary>
        /// Gets or sets the ID of the blog post.
        /// </summary>
        public long PostID
        {
            get { return m_iPostID; }
            set { m_iPostID = value; }
        }
        /// <summary>
        /// Gets or sets the creator's display name.
        /// </summary>
        public string CreatorDisplayName
        {
            get { return m_sCreatorDisplayName; }
            set { m_sCreatorDisplayName = value; }
        }
        /// <summary>
        /// Gets or sets the creator's first name.
        /// </summary>
        public string CreatorFName
        {
            get { return m_sCreatorFName; }
            set { m_sCreatorFName = value;}
        }
        /// <summary>
        /// Gets or sets the creator's last name.
        /// </summary>
        public string CreatorLName
        {
            get { return m_sCreatorLName; }
            set { m_sCreatorLName = value; }
        }
        #endregion Properties
    }
    #endregion  BlogPostData
    #region BlogRoll
    /// <summary>
    /// Defines a blog's BlogRoll.
    /// </summary>
    [Serializable()]
    public class BlogRoll
    {
        #region Members
        private long m_iID;
        private BlogRollItem[] m_aBlogRoll = new BlogRollItem[0];
        #endregion
        #region Properties
        /// <summary>
        /// Gets or sets the blogrolls items.
        /// </summary>
        public BlogRollItem[] Items
        {
            get
            {
                return m_aBlogRoll;
            }
            set
            {
                m_aBlogRoll = value;
            }
        }
        /// <summary>
        /// Gets or sets the BlogRoll ID.
        /// </summary>
        public long ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        #endregion

        #region Methods
        /// <summary>
        /// Gets an item from a specified position in the BlogRoll array.
        /// </summary>
        /// <param name="index">Position of blogroll item to retrieve.</param>
        /// <returns>Instance of BlogRollItem.</returns>
        public BlogRollItem RollItem(Int32 index)
        {

            // The single & still evaluates both sides, but if the array is null the && then stops
            // before Length is read. Example: with 3 items, indexes 0 to 2 return an item and 3
            // returns null.
            if ((m_aBlogRoll != null) & (index > -1) && (m_aBlogRoll.Length >= (index + 1)))
            {
                return m_aBlogRoll[index];
            }
            else
            {
                return null;

            }
        }
        /// <summary>
        /// Gets the number of BlogRoll items in the blog.
        /// </summary>
        /// <returns>Integer greater than or equal to 0.</returns>
        public Int32 Length()
        {
            // Returns 0 both for a null array and for an empty one.
            return (m_aBlogRoll != null && (m_aBlogRoll.Length > 0)) ? m_aBlogRoll.Length : 0;

        }
        #endregion Methods
    }
    #endregion 
    #region BlogRollItem
    /// <summary>
    /// Defines a blog's BlogRoll item.
    /// </summary>
    [Serializable()]
    public class BlogRollItem
    {
        #region Members
        private long m_iID;
        private string m_sName = "";
        private string m_sURL = "";
        private string m_sDescription = "";
        private string m_sRelationship = "";
        #endregion
        #region Properties
        /// <summary>
        /// Gets or sets the name of the BlogRoll item.
        /// </summary>
        public string LinkName
        {
            get { return m_sName; }
            set { m_sName = value; }
        }
        /// <summary>
        /// Gets or sets a URL associated with the BlogRoll item.
        /// </summary>
        public string URL
        {
            get { return m_sURL; }
            set { m_sURL = value; }
        }
        /// <summary>
        /// Gets or sets a description for the BlogRoll item.
        /// </summary>
        public string ShortDescription
        {
            get { return m_sDescription; }
            set { m_sDescription = value; }
        }
        /// <summary>
        /// Gets or sets the relationship for the blog roll item.
        /// </summary>
        /// <remarks><para>By default, there are two fields that can be used: friends and contacts. However, new entries can be made to the BlogRollRelationships structure type.</para></remarks>
        public string Relationship
        {
            get { return m_sRelationship; }
            set { m_sRelationship = value; }
        }
        /// <summary>
        /// Gets the ID of the blogroll item.
        /// </summary>
        public long ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }
        #endregion
    }
    #endregion
}

/*
 * Describes one rating and review of a content item, mostly as public fields. Their starting
 * values include user name Anonymous, state Active, and a rating date taken in UTC when the object
 * is created. Only Rating enforces a range.
 */
using System;
using Jallavik.Cms.Common;


namespace Jallavik.Cms
{
    [Serializable]
    public class ContentReviewData
    {
        public long ID;
        private int m_iRating = 1;
        public long UserID;
        public long ContentID;
        private string m_sQuickLink = "";
        public string Username = "Anonymous";
        public string UserAvatar = "";
        public string UserFirstName = "";
        public string UserDisplayName = "";
        public string UserLastName = "";
        public string VisitorID = "";
        public DateTime RatingDate = DateTime.UtcNow;
        public string UserComments = "";
        public Jallavik.Cms.Common.EkEnumeration.ContentReviewState State = Common.EkEnumeration.ContentReviewState.Active;
        public decimal AverageRating;
        public int NumberofRatings;
        public string ContentTitle = "";
        public int ContentLanguage = 1033;
        public string ContentHTML = "";

        // Properties related to editable content
        public string AssetID = "";
        public string AssetVersion = "";
        /// <summary>
        /// Each instance gets its own new AssetData object, so changes to one review's asset data
        /// do not affect another review.
        /// </summary>
        public Common.AssetData AssetData = new Common.AssetData();
        private int m_inttype = 1;

        public string ContentQuickLink
        {
            get { return m_sQuickLink; }
            set { m_sQuickLink = value; }
        }
        public int ContentType
        {
            get { return m_inttype; }
            set { m_inttype = value; }
        }
        /// <summary>
        /// Values 0 to 10 are stored. Anything else is dropped and the old value is kept; for
        /// example, setting 11 or -1 leaves the default 1.
        /// </summary>
        public int Rating
        {
            get { return m_iRating; }
            set { if ((value > -1) & (value < 11)) { m_iRating = value; } }
        }       
    }
}

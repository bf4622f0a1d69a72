/*
 * Carries one rating of a content item: who rated it (a user id or a visitor id string), the
 * score, free-text comments, a review state, the content language and the rating date. It derives
 * from CmsData closed over itself, and its properties only store and return their fields without
 * validation.
 */
using System;
using Jallavik.Cms.Common;


namespace Jallavik.Cms
{
    /// <summary>
    /// Object holds content rating data.
    /// </summary>
    [Serializable]
    public class ContentRatingData : CmsData<ContentRatingData>
    {
        private long _contentId;
        private long _userId;
        private int _userRating;
        /// <summary>
        /// Unlike the string fields of the content classes, UserComments and VisitorId are not
        /// initialised and stay null until set.
        /// </summary>
        private string _userComments;
        private EkEnumeration.ContentReviewState _contentReviewState;
        private int _contentLanguageId;
        private string _visitorId;
        /// <summary>
        /// Holds DateTime.MinValue when never assigned.
        /// </summary>
        private DateTime _ratingDate;

        public long ContentId
        {
            get { return _contentId; }
            set { _contentId = value; }
        }
        public long UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }
        public int UserRating
        {
            get { return _userRating; }
            set { _userRating = value; }
        }
        public string UserComments
        {
            get { return _userComments; }
            set { _userComments = value; }
        }
        public EkEnumeration.ContentReviewState ContentReviewState
        {
            get { return _contentReviewState; }
            set { _contentReviewState = value; }
        }
        public int ContentLanguageId
        {
            get { return _contentLanguageId; }
            set { _contentLanguageId = value; }
        }
        public string VisitorId
        {
            get { return _visitorId; }
            set { _visitorId = value; }
        }
        public DateTime RatingDate
        {
            get { return _ratingDate; }
            set { _ratingDate = value; }
        }
    }
}

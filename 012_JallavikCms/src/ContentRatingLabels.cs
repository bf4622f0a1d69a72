/*
 * Names the eleven texts for a content rating: headers, messages and labels for feedback,
 * comments, validation, thanks, good and bad, already-rated, cookies required, characters
 * remaining, rating level and total ratings. Each starts as a fixed short string from its field
 * initializer and can be replaced through its setter. Getters return whatever is stored, with no
 * lookup or formatting in this class.
 */
using System;


namespace Jallavik.Cms
{
    [Serializable]
    public class ContentRatingLabels
    {
        /// <summary>
        /// These initial strings are what every new instance returns until a setter replaces them.
        /// Changing one here changes the default for every caller that does not override it.
        /// </summary>
        private string _FeedbackHeader = "res_ctrt_feed";
        private string _UserCommentsHeader = "res_ctrt_cmnt";
        private string _ValidationMessage = "res_ctrt_vld";
        private string _ThankYouMessage = "res_ctrt_thnk";
        private string _GoodLabel = "res_ctrt_good";
        private string _BadLabel = "res_ctrt_bad";
        private string _AlreadyRatedMessage = "res_ctrt_rated";
        private string _CookiesRequiredMessage = "res_ctrt_cook";
        private string _CharsRemainingLabel = "res_ctrt_chars";
        private string _RatingLevelLabel = "res_ctrt_lvl";
        private string _TotalRatingsLabel = "res_ctrt_ttl";

        /// <summary>
        /// Setters accept any value, null included, and getters return it unchanged.
        /// </summary>
        public string FeedbackHeader
        {
            get { return this._FeedbackHeader; }
            set { this._FeedbackHeader = value; }
        }

        public string UserCommentsHeader
        {
            get { return this._UserCommentsHeader; }
            set { this._UserCommentsHeader = value; }
        }

        public string ValidationMessage
        {
            get { return this._ValidationMessage; }
            set { this._ValidationMessage = value; }
        }

        public string ThankYouMessage
        {
            get { return this._ThankYouMessage; }
            set { this._ThankYouMessage = value; }
        }

        public string GoodLabel
        {
            get { return this._GoodLabel; }
            set { this._GoodLabel = value; }
        }

        public string BadLabel
        {
            get { return this._BadLabel; }
            set { this._BadLabel = value; }
        }

        public string AlreadyRatedMessage
        {
            get { return this._AlreadyRatedMessage; }
            set { this._AlreadyRatedMessage = value; }
        }

        public string CookiesRequiredMessage
        {
            get { return this._CookiesRequiredMessage; }
            set { this._CookiesRequiredMessage = value; }
        }

        public string CharsRemainingLabel
        {
            get { return this._CharsRemainingLabel; }
            set { this._CharsRemainingLabel = value; }
        }

        public string RatingLevelLabel
        {
            get { return this._RatingLevelLabel; }
            set { this._RatingLevelLabel = value; }
        }

        public string TotalRatingsLabel
        {
            get { return this._TotalRatingsLabel; }
            set { this._TotalRatingsLabel = value; }
        }

    } 
}

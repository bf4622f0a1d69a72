/*
 * Holds one failing link found by a check: its URL and id, the failure message, the check type and
 * error context, plus a flag, a title and an edit URL. The constructor copies each argument
 * straight into a settable property without checking it.
 */
namespace Jallavik.Cms.Contracts.Link
{
    public class BadLink
    {
        /// <summary>
        /// isFirst defaults to false, and urlTitle and editUrl default to empty strings, so callers
        /// may leave them out.
        /// </summary>
        public BadLink(string url, string urlId, string message, string checkType, string errorContext, bool isFirst = false, string urlTitle = "", string editUrl = "")
        {
            Url = url;
            Message = message;
            UrlId = urlId;
            CheckType = checkType;
            ErrorContext = errorContext;
            IsFirst = isFirst;
            UrlTitle = urlTitle;
            EditUrl = editUrl;
        }

        public string ErrorContext
        {
            get;
            set;
        }

        public string CheckType
        {
            get;
            set;
        }

        public string Url
        {
            get;
            set;
        }

        public string UrlId
        {
            get;
            set;
        }

        public string Message
        {
            get;
            set;
        }

        public bool IsFirst
        {
            get;
            set;
        }

        public string UrlTitle
        {
            get;
            set;
        }

        public string EditUrl
        {
            get;
            set;
        }
    }
}

/*
 * Carries one history entry for a content item: its id, language, title, comment, status, user and
 * display names, images and insert date. Each property reads and writes its own field directly,
 * with no checks or conversions.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class ContentHistoryData
    {
        private string m_strTitle = "";
        private string m_strComment = "";
        private string m_strStatus = "";
        /// <summary>
        /// DateTime.MinValue means the insert date was never assigned. DisplayDateInserted is a
        /// separate string that is not computed from this field, so the two can disagree unless
        /// both are set.
        /// </summary>
        private DateTime m_dtDateInserted = DateTime.MinValue;
        private string m_strDisplayDateInserted = "";
        private string m_strUserName = "";
        private string m_image = "";
        private string m_imageThumbnail = "";
        private string m_strDisplayName = "";
        private long m_intId;
        private int m_intLangId;

        public ContentHistoryData() { }
        public string DisplayName { get { return m_strDisplayName; } set { m_strDisplayName = value; } }
        public string Image { get { return m_image; } set { m_image = value; } }
        public string ImageThumbnail { get { return m_imageThumbnail; } set { m_imageThumbnail = value; } }
        public long Id { get { return m_intId; } set { m_intId = value; } }
        public int LanguageId { get { return m_intLangId; } set { m_intLangId = value; } }
        public string Title { get { return m_strTitle; } set { m_strTitle = value; } }
        public string Comment { get { return m_strComment; } set { m_strComment = value; } }
        public string Status { get { return m_strStatus; } set { m_strStatus = value; } }
        public DateTime DateInserted { get { return m_dtDateInserted; } set { m_dtDateInserted = value; } }
        public string DisplayDateInserted { get { return m_strDisplayDateInserted; } set { m_strDisplayDateInserted = value; } }
        public string UserName { get { return m_strUserName; } set { m_strUserName = value; } }
    }
}

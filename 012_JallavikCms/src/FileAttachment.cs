using System;
using Jallavik.Cms.Common;



namespace Jallavik.Cms
{
    #region AssetFolder

    /// <summary>
    /// Class for File Attachment
    /// </summary>
    [Serializable()]
    public class FileAttachment
    {

        private long m_iID;
        /// <summary>
        /// The ID of the file attachment, as stored in the database.
        /// </summary>
        public long ID
        {
            get { return m_iID; }
        }
        /// <summary>
        /// Sets the File Attachment ID.
        /// </summary>
        /// <param name="id"></param>
        public void SetID(long id)
        {
            m_iID = id;
        }

        /// <summary>
        /// Note:  I left the vars public here purposefully
        /// </summary>
        public long ReplyID = -1;
        public string Filename = "";
        public string Filepath = "";
        /// <summary>
        /// Note:  I left the vars public here purposefully
        /// </summary>
        public int FileSize = -1;
        public string MimeType = "";
        /// <summary>
        /// Indicates as to whether or not the file exists in the database, so we can prevent adding a reply attachment twice.
        /// </summary>
        public bool DoesExist = false;
    }

    #endregion
}

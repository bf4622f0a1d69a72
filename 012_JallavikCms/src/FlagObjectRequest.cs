using System;
using System.Web;

namespace Jallavik.Cms
{
    /// <summary>
    /// Defines criteria about the flag request in common tasks. 
    /// Provides Flag information on file of Get Flag Object.
    /// </summary>
    [Serializable()]
    public class FlagObjectRequest : SortRequest
    {
        #region members

        private long m_intObjectId;
        private int m_intLangId;
        private int m_intObjectType;
        private long m_intUserId;
        private long m_intFlagItemId;
        private DateTime m_dtCreated;
        private DateTime m_dtModified;
        private string m_strComment;
        private long m_intEntryId;
        private long m_intFlagId;
        /// <summary>
        /// Holds a string despite the "int" prefix; the constructor sets it to String.Empty.
        /// </summary>
        private string m_intVisitorId;
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the Flag entry ID. This is the primary key field in the flagitem table.
        /// </summary>
        /// <returns> (long) </returns>
        public long FlagEntryId
        {
            get { return (this.m_intEntryId); }
            set { this.m_intEntryId = value; }
        }
        /// <summary>
        /// Gets or sets the content id of the flagged object.
        /// </summary>
        /// <returns> (long) </returns>
        public long ObjectId
        {
            get { return(this.m_intObjectId); }
            set { this.m_intObjectId = value; }
        }
        /// <summary>
        /// Gets or sets the content type (smart form =3333, content =1, forums=2000 etc.)
        /// </summary>
        /// <returns> (int) </returns>
        public int ObjectType
        {
            // A raw int, not an enum; the summary lists sample values.
            get { return(this.m_intObjectType); }
            set { this.m_intObjectType = value; }
        }
        /// <summary>
        /// Gets or sets the language id of the flagged object.
        /// </summary>
        /// <returns> (int) </returns>
        public int ObjectLanguage
        {
            get { return(this.m_intLangId); }
            set { this.m_intLangId = value; }
        }
        /// <summary>
        /// Gets or sets the user id of the user who flagged the object.
        /// </summary>
        /// <returns> (long) </returns>
        public long UserId
        {
            get { return(this.m_intUserId); }
            set { this.m_intUserId = value; }
        }
        /// <summary>
        /// Gets or sets the visitor id of the visitor who flagged the object.
        /// </summary>
        /// <returns> (string) </returns>
        public string VisitorId
        {
            get { return(this.m_intVisitorId); }
            set { this.m_intVisitorId = value; }
        }
        /// <summary>
        /// Gets or sets the date which the flag was applied to the object.
        /// </summary>
        /// <returns> (DateTime) </returns>
        public DateTime DateCreated
        {
            get { return(this.m_dtCreated); }
            set { this.m_dtCreated = value; }
        }
        /// <summary>
        /// Gets or sets the date which the flag was last modified on the object.
        /// </summary>
        /// <returns> (DateTime) </returns>
        public DateTime DateModified
        {
            get { return(this.m_dtModified); }
            set { this.m_dtModified = value; }
        }
        /// <summary>
        /// Gets or sets the flag id of the applied flag on the object.
        /// </summary>
        /// <returns> (long) </returns>
        public long FlagId
        {
            get { return(this.m_intFlagId); }
            set { this.m_intFlagId = value; }
        }
        /// <summary>
        /// Gets or sets the Flag item id of the object. 
        /// </summary>
        /// <returns> (long) </returns>
        public long FlagItemId
        {
            get { return(this.m_intFlagItemId); }
            set { this.m_intFlagItemId = value; }
        }
        /// <summary>
        /// Gets or sets the comment of the flagging transaction of the object.
        /// </summary>
        /// <returns> (string) </returns>
        public string FlagComment
        {
            get { return(this.m_strComment); }
            set { this.m_strComment = value; }
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Flag Object with Basic Initialization
        /// </summary>
        public FlagObjectRequest()
        {
            this.m_intEntryId = 0;
            this.m_intObjectId = 0;
            this.m_intLangId = 0;
            this.m_intObjectType = 0;
            this.m_intUserId = 0;
            this.m_intVisitorId = String.Empty;
            // Both dates default to the UTC time the object is built, not MinValue, so an unset
            // date still looks like a real one.
            this.m_dtCreated = DateTime.UtcNow;
            this.m_dtModified = DateTime.UtcNow;
            this.m_intFlagId = 0;
            this.m_intFlagItemId = 0;
            this.m_strComment = String.Empty;
        }
        #endregion
    }
}

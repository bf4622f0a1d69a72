namespace Jallavik.Cms
{
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Text;
    using System.Xml.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>
    /// A flag entry left on an object.
    /// </summary>
    [Serializable]
    public class ObjectFlagData : CmsData<ObjectFlagData>
    {
        #region Properties

        /// <summary>
        /// The obsolete members share their backing fields with the current properties, so setting
        /// either name changes both.
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use FlagDefinitionId.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long FlagId { get { return this._flagId; } set { this._flagId = value; } }

        [Obsolete("Deprecated in 8.5.  Use Id.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long FlagEntryId { get { return this._flagEntryId; } set { this._flagEntryId = value; } }

        [Obsolete("Deprecated in 8.5.  Use FlagOptionId.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long FlagItemId { get { return this._flagItemId; } set { this._flagItemId = value; } }

        [Obsolete("Deprecated in 8.5.  Use Comment.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string FlagComment { get { return this._comment; } set { this._comment = value; } }

        [Obsolete("Deprecated in 8.5.  Use Date.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public DateTime FlagDate { get { return this._flagDate; } set { this._flagDate = value; } }

        #endregion

        #region Attributes

        private long _flagEntryId;
        private long _flagId;
        private long _flagItemId;

        /// <summary>
        /// The date the Flag Entry was created.
        /// </summary>
        private DateTime _flagDate = DateTime.UtcNow;

        /// <summary>
        /// The "note" left by the user when creating a Flag Entry.
        /// </summary>
        private string _comment = string.Empty;

        /// <summary>
        /// The visitor id defaults to an empty string rather than null.
        /// </summary>
        private string _vistorId = string.Empty;
        private string _strXml = string.Empty;

        #endregion

        #region Constructor

        public ObjectFlagData()
            : base()
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns this ObjectFlagData in XML form as a string.
        /// </summary>
        /// <returns></returns>
        public string ToXmlString()
        {
            // Any failure while serializing leaves the cached XML empty and returns an empty
            // string; no exception reaches the caller.
            try
            {
                // The XML is built once and cached; later changes to the properties are not
                // reflected unless the cache is empty again.
                if (string.IsNullOrEmpty(this._strXml))
                {
                    System.IO.MemoryStream stream = new System.IO.MemoryStream();
                    Byte[] bytes = null;
                    System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();

                    // The serializer is created for the runtime type of this instance.
                    System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(this.GetType());
                    serializer.Serialize(stream, this);
                    bytes = stream.ToArray();

                    // The bytes go through Base64 and straight back, so the result is the same as
                    // decoding the stream bytes as UTF-8.
                    this._strXml = Convert.ToBase64String(bytes, 0, bytes.Length);
                    this._strXml = encoding.GetString(Convert.FromBase64String(this._strXml));
                }
            }
            catch { this._strXml = string.Empty; }

            return this._strXml;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Unique ID of the FlagEntry object.
        /// </summary>
        public override long Id { get { return this._flagEntryId; } set { this._flagEntryId = value; } }

        /// <summary>
        /// Id of the flag option chosen for this Flag Entry.
        /// </summary>
        [XmlElement("FlagEntryId")]
        public long FlagOptionId { get { return this._flagItemId; } set { this._flagItemId = value; } }

        /// <summary>
        /// This will give you the id of the Flag (Flag is a collection of FlagEntries)
        /// </summary>
        public long FlagDefinitionId { get { return this._flagId; } set { this._flagId = value; } }

        /// <summary>
        /// Returns the date created in UTC format.
        /// </summary>
        [XmlElement("FlagDate")]
        public DateTime Date { get { return this._flagDate; } set { this._flagDate = value; } }

        /// <summary>
        /// Gets or sets the Comment property on a Flag Entry.
        /// </summary>
        [XmlElement("FlagComment")]
        public string Comment { get { return this._comment; } set { this._comment = value; } }


        /// <summary>
        /// If no user is logged in or the userid is -1, you may want to make a database entry
        /// UNKNOWN and allow unknown users to flag items. That is the point of this property.
        /// </summary>
        public string VisitorID { get { return this._vistorId; } set { this._vistorId = value; } }
        /// <summary>
        /// UserId and ObjectId have no initializer and start at zero.
        /// </summary>
        public long UserId { get; set; }

        public long ObjectId { get; set; }

		/// <summary>
		/// Flag and FlagEntries are not based on a specific type of object (i.e. metadata id, content id, etc...).
		/// The ID is generic.  The ObjectType allows us to specify the specific type of object that this Flag/FlagEntry
		/// represents.
		/// </summary>
		public Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes ObjectType { get; set; }

        /// <summary>
        /// Language of the object associated with this flag (NOT) the language of the flag itself.
        /// </summary>
        public int ObjectLanguageId { get; set; }

        #endregion
    }
}

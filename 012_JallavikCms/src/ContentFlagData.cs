/*
 * Holds one flag entry placed on a content asset, with the flag definition, the flagging user or
 * visitor and a comment, and can render itself as XML. ToXmlString serializes the whole object
 * with XmlSerializer once and keeps the text in a private cache, so the first successful call
 * fixes the output and later property changes do not show up in it.
 */
using System;
using System.Xml.Serialization;
using System.IO;
using System.Text;
using Jallavik.Cms.Common;


namespace Jallavik.Cms
{
    /// <summary>
    /// Jallavik.Cms.ContentFlagData
    /// </summary>
    [Serializable()]
    public class ContentFlagData : ContentBaseData
    {
        private long m_iFlagEntryID;
        private long m_intFlagID;
        private string m_assetID = "";
        private string m_assetVersion = "";
        private string m_strFlagName = string.Empty;
        private int m_contentType;
        /// <summary>
        /// Set to the current UTC time when the instance is constructed, so a new object carries
        /// its creation time until FlagDate is assigned.
        /// </summary>
        private DateTime m_dtFlagDate = DateTime.UtcNow;
        private string m_strComment = string.Empty;
        /// <summary>
        /// FlagDefinition and FlaggedUser start as fresh empty objects rather than null, so their
        /// members can be read without a null check until a setter assigns null.
        /// </summary>
        private FlagDefData m_objFlagDefinition = new FlagDefData();
        private string m_strVisitorId = string.Empty;
        private UserBaseData m_objUserData = new UserBaseData();
        /// <summary>
        /// Cache for ToXmlString; empty means not yet built or the last attempt failed.
        /// </summary>
        private string m_strXml = string.Empty;
        /// <summary>
        /// Filled in from outside; nothing in this class computes it.
        /// </summary>
        private int m_intTotalFlags;

        public long EntryId { get { return m_iFlagEntryID; } set { m_iFlagEntryID = value; } }
        public long FlagId { get { return m_intFlagID; } set { m_intFlagID = value; } }
        public string AssetID { get { return m_assetID; } set { m_assetID = value; } }
        public string AssetVersion { get { return m_assetVersion; } set { m_assetVersion = value; } }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.FlagName
        /// </summary>
        public string FlagName { get { return m_strFlagName; } set { m_strFlagName = value; } }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.ContentType
        /// </summary>
        public int ContentType { get { return m_contentType; } set { m_contentType = value; } }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.FlagDate
        /// </summary>
        public DateTime FlagDate { get { return m_dtFlagDate; } set { m_dtFlagDate = value; } }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.FlagComment
        /// </summary>
        public string FlagComment { get { return m_strComment; } set { m_strComment = value; } }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.FlagDefinition
        /// </summary>
        public FlagDefData FlagDefinition
        {
            get { return m_objFlagDefinition; }
            set { m_objFlagDefinition = value; }
        }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.VisitorId
        /// </summary>
        public string VisitorID
        {
            get { return m_strVisitorId; }
            set { m_strVisitorId = value; }
        }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.FlaggedUser
        /// </summary>
        public UserBaseData FlaggedUser
        {
            get { return m_objUserData; }
            set { m_objUserData = value; }
        }
        /// <summary>
        /// Jallavik.Cms.ContentFlagData.ToXmlString
        /// </summary>
        /// <returns>XML representation of this object.</returns>
        public string ToXmlString()
        {
            try
            {
                // An empty cache, whether never built or cleared by a failure, leads to a fresh
                // serialization.
                if (string.IsNullOrEmpty(m_strXml))
                {
                    // instance of a memory stream object.
                    MemoryStream objStream = new MemoryStream(); 
                    // Instance of a encoding object
                    byte[] b = null;
                    UTF8Encoding enc = new UTF8Encoding();
                    // create an instance of XmlSerializer
                    XmlSerializer serializer = new XmlSerializer(typeof(Jallavik.Cms.ContentFlagData));
                    // serialize the collection
                    serializer.Serialize(objStream, this);
                    // set the array size
                    b = objStream.ToArray();

                    // The bytes go to Base64 and straight back, so GetString decodes exactly the
                    // bytes the serializer wrote, as UTF-8.
                    m_strXml = Convert.ToBase64String(b, 0, b.Length);
                    m_strXml = enc.GetString(System.Convert.FromBase64String(m_strXml));
                }
            }
            catch
            {
                // Any exception from serializing is swallowed: the call returns an empty string,
                // and because the cache stays empty the next call tries again.
                m_strXml = string.Empty;
            }
            return m_strXml;
        }

        /// <summary>
        /// Total number of flags on the given asset.
        /// </summary>
        public int TotalFlags { get { return m_intTotalFlags; } set { m_intTotalFlags = value; } }
    }
}

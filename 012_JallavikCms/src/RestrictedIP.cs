using System;

namespace Jallavik.Cms
{
	/// <summary>
    /// This object defines the properties associated with a RestrictedIP in a Discussion Board 
    /// </summary>
    [Serializable]
    public class RestrictedIP
    {
        /// <summary>
        /// Id and date are read-only properties, set through SetRestrictedID and
        /// SetRestrictedSince; serializers that need public setters will not fill them in.
        /// </summary>
        private long m_iID;
        /// <summary>
        /// RestrictedSince defaults to the UTC time the object is built.
        /// </summary>
        private DateTime m_dtRestrictedSince = DateTime.UtcNow;
        /// <summary>
        /// Starts as an empty array, not null, so it can be iterated at once; the setter can still
        /// assign null.
        /// </summary>
        private FolderData[] m_aAppliesTo = new FolderData[0];

        /// <summary>
        /// Gets the id of restricted IP's.
        /// </summary>
        public long RestrictedID
        {
            get { return(m_iID); }
        }

        /// <summary>
        /// Gets the DateTime of when the restricted IP's were enforced.
        /// </summary>
        public DateTime RestrictedSince
        {
            get { return(m_dtRestrictedSince); }
        }

        /// <summary>
        /// Gets the Boards and Forums this IP is restricted from. 
        /// </summary>
        public FolderData[] AppliesTo
        {
            get { return(m_aAppliesTo); }
            set { m_aAppliesTo = value; }
        }

        /// <summary>
        /// Allows entering of the RestrictedID
        /// </summary>
        /// <param name="id"> (long) ID of the restricted rule.</param>
        public void SetRestrictedID(long id)
        {
            m_iID = id;
        }
        /// <summary>
        /// Allows you to set that the IP has been restricted as of the desired date.
        /// </summary>
        /// <param name="Since"> (DateTime) Date the IP restriction was created.</param>
        public void SetRestrictedSince(DateTime Since)
        {
            m_dtRestrictedSince = Since;
        }
        /// <summary>
        /// Gets the actual IP. 
        /// </summary>
	    public string IPMask = "";
    }
}

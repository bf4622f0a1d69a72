using System;
using System.Runtime.CompilerServices;

namespace Jallavik.Cms
{
    /// <summary>
    /// Represents the rank of a member based on their post count.
    /// </summary>
    [Serializable()]
    public class UserRank
    {
        /// <summary>
        /// Read through ID and written only through SetID. It is 0 until SetID is called.
        /// </summary>
        private long m_iID;
        /// <summary>
        /// User rank ID
        /// </summary>
        public long ID
        {
            get
            {
                return (m_iID);
            }
        }
        /// <summary>
        /// Used when updating a user rank.
        /// </summary>
        public bool StartGroup = false;
        /// <summary>
        /// Starts as an empty array so callers can loop over AppliesTo without a null check. The
        /// setter stores whatever it is given, including null.
        /// </summary>
        FolderData[] m_aAppliesTo = new FolderData[0];

        /// <summary>
        /// (Supported in Jallavik 6.8 and later) Gets and sets an array of Folder locations that get assigned the user rank
        /// </summary>
        public FolderData[] AppliesTo
        {
            get
            {
                return (m_aAppliesTo);
            }
            set
            {
                m_aAppliesTo = value;
            }
        }

        /// <summary>
        /// Used to set the user rank's id.
        /// </summary>
        /// <param name="id">The user rank's id.</param>
        public void SetID(long id)
        {
            // ID has no setter, so this is the only way to change the rank's ID.
            m_iID = id;
        }
        /// <summary>
        /// User rank name
        /// </summary>
        public string Name = "";
        /// <summary>
        /// Minimum number of posts required to attain rank
        /// </summary>
        public int Posts = -1;
        /// <summary>
        /// User rank icon
        /// </summary>
        public string IconImage = "";
    }
}

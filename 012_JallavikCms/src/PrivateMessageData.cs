/*
 * Holds one private message with its sender details and the array of recipients.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class PrivateMessageData : CmsData<PrivateMessageData>
    {
        #region variables

        private PrivateMessageRecipientData[] _recipientArray = new PrivateMessageRecipientData[0];

        #endregion variables

        #region properties
        /// <summary>
        /// Reads and writes the same base Id as the Id property, so both names always agree.
        /// </summary>
        [Obsolete("Deprecated in 8.5. Use 'Id'.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public long ID { get { return base.Id; } set { base.Id = value; } }
        public long FromUserID { get; set; }
        public string FromUserDisplayName { get; set; }
        public bool FromUserDeleted { get; set; }
        public DateTime DateCreated { get; set; }
        public string Subject { get; set; }
        public string Message { get; set; }
        public int Ext_Values { get; set; }
        public long FolderID { get; set; }
        public PrivateMessageRecipientData[] Recipients { get { return _recipientArray; } set { _recipientArray = value; } }

        #endregion properties

        #region methods
        [Obsolete("Deprecated in 8.5. Use 'Id'.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public void SetID(long id) { Id = id; }

        /// <summary>
        /// Grows the array by one and puts Recipient in the new last slot, overwriting the
        /// placeholder stored first, so a null argument leaves null there. Array.Resize allocates a
        /// new array, so arrays fetched earlier from Recipients miss the addition, and a Recipients
        /// set to null makes this throw.
        /// </summary>
        public void AddRecipient(PrivateMessageRecipientData Recipient)
        {
            Array.Resize(ref _recipientArray, Recipients.Length + 1);
            _recipientArray[_recipientArray.Length - 1] = new PrivateMessageRecipientData();
            _recipientArray[_recipientArray.Length - 1] = Recipient;
        }
        #endregion methods

    }
}

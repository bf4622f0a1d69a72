/*
 * Holds one recipient's copy of a private message: the target user, read state and folder.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class PrivateMessageRecipientData : CmsData<PrivateMessageRecipientData>
    {
        #region properties
        /// <summary>
        /// ID and Id both read and write base.Id, so the obsolete name and the new one always
        /// agree.
        /// </summary>
        [Obsolete("Deprecated in 8.5. Use 'Id'.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public long ID { get { return base.Id; } set { base.Id = value; } }
        /// <summary>
        /// Overrides only to pass straight through to the base property.
        /// </summary>
        public override long Id { get { return base.Id; } set { base.Id = value; } }
        public long PrivateMessageID { get; set; }
        public long ToUserID { get; set; }
        public string ToUserDisplayName { get; set; }
        public bool Read { get; set; }
        public long FolderID { get; set; }
        public int Ext_Values { get; set; }

        #endregion properties

        #region methods

        [Obsolete("Deprecated in 8.5. Use 'Id'.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public void SetID(long id) { Id = id; }

        #endregion methods

    }
}

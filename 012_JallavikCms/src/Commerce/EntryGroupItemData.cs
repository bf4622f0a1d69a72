/*
 * Links a catalog entry to a group through an id, a group id and an entry id, plus a display order
 * that defaults to 1.
 */
namespace Jallavik.Cms.Commerce
{
    

    /// <summary>
    /// Holds information about an product's group item
    /// </summary>
    [System.Serializable()]
    public class EntryGroupItemData
    {
        #region Private Members
        /// <summary>
        /// Fields are protected so OptionGroupItemData can assign them in its own constructor;
        /// neither constructor here sets the display order.
        /// </summary>
        protected long _id;
        protected long _groupId;
        protected long _entryId;
        protected int m_iDisplayOrder = 1;
        #endregion

        #region Constructors

        public EntryGroupItemData() { }
        public EntryGroupItemData(long id, long groupId, long entryId)
        {
            _id = id;
            _groupId = groupId;
            _entryId = entryId;
        }

        #endregion

        #region Public Fields

        public long Id { get { return _id; } set { _id = value; } }
        public long GroupId { get { return _groupId; } set { _groupId = value; } }
        public long EntryId { get { return _entryId; } set { _entryId = value; } }        
        public int DisplayOrder { get { return m_iDisplayOrder; } set { m_iDisplayOrder = value; } }
        #endregion
    }
}

/*
 * Holds a product group's id, owning entry id, group type, name, description and display order.
 * The full constructor sets everything except DisplayOrder, which stays at 1. The parameterless
 * constructor leaves Id and EntryId at zero and GroupType at the enum's default value.
 * OptionGroupData extends this class with an image and an option list.
 */
namespace Jallavik.Cms.Commerce
{
    
    /// <summary>
    /// This is a base class to hold information about a product group
    /// </summary>
    [System.Serializable()]
    public class EntryGroupData
    {
        #region Members

        private long _id;
        private long _entryId;
        private Jallavik.Cms.Common.EkEnumeration.EntryGroupType _eType;
        /// <summary>
        /// Name and description start as empty strings, so they are null only if set to null.
        /// </summary>
        private string _name = "";
        private string _desc = "";
        /// <summary>
        /// This default of 1 holds under both constructors unless DisplayOrder is assigned.
        /// </summary>
        private int _iDisplayOrder = 1;

        #endregion

        #region Constructors

        public EntryGroupData() { }
        public EntryGroupData(long id, string groupName, string description, long entryId, Jallavik.Cms.Common.EkEnumeration.EntryGroupType groupType)
        {
            this._id = id;
            this._name = groupName;
            this._desc = description;
            this._entryId = entryId;
            this._eType = groupType;
        }

        #endregion

        #region Properties

        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }

        public string Description
        {
            get { return this._desc; }
            set { this._desc = value; }
        }

        public long EntryId
        {
            get { return this._entryId; }
            set { this._entryId = value; }
        }

        public Jallavik.Cms.Common.EkEnumeration.EntryGroupType GroupType
        {
            get { return this._eType; }
            set { this._eType = value; }
        }

        public int DisplayOrder
        {
            get { return _iDisplayOrder; }
            set { _iDisplayOrder = value; }
        }
        #endregion
    }
}

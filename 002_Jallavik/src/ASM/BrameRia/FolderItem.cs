/*
 * Holds one folder listing entry: its id, name, created and modified times, item type and content
 * status, with plain get and set access.
 */
using System;

namespace Jallavik.ASM.BrameRia
{

    public class FolderItem
    {
        private string _id;
        private string _name;
        private DateTime _last_edit_date;
        private DateTime _created_date;
        private ItemType _itemType;
        private string _contentStatus;
        
        public FolderItem()
        {
            this._id = "";
            this._name = "";
            // DateTime.MinValue marks a time that has not been set.
            this._last_edit_date = DateTime.MinValue;
            this._created_date = DateTime.MinValue;
            // A new entry defaults to the Folder type, so callers describing other items must set
            // Type.
            this._itemType = ItemType.Folder;
            this._contentStatus = "";
        }

        public string Id
        {
            get { return this._id; }
            set { this._id = value; }
        }
        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }

        public DateTime DateModified
        {
            get { return this._last_edit_date; }
            set { this._last_edit_date = value; }
        }

        public DateTime DateCreated
        {
            get { return this._created_date; }
            set { this._created_date = value; }
        }

        public ItemType Type
        {
            get { return this._itemType; }
            set { this._itemType = value; }
        }
 
        public string ContentStatus
        {
            get { return _contentStatus; }
            set { _contentStatus = value; }
        }        
    }

}

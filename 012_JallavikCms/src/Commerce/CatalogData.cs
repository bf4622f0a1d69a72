/*
 * Holds a catalog's id and name; Name starts as an empty string instead of null, and Id starts at
 * zero.
 */
using System;

namespace Jallavik.Cms.Commerce
{
    [Serializable()]
    public class CatalogData
    {

        #region Members

        private long _id;
        public long Id { get { return this._id; } set { this._id = value; } }

        public string Name { get { return _name; } set { _name = value; } }
        private string _name = "";
        #endregion
    }
}

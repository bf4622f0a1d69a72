/*
 * Adds a database name and one more array of meta ids to the folder metadata fields; both start
 * null and, like the base arrays, are kept by reference.
 */
using System;

namespace Jallavik.WindowsServices.Core
{
    [Serializable]
    public class FolderMetaDataIds : FolderMetaData
    {
        #region Member variables

        private string _database;
        private int[] _metaIds;

        #endregion

        #region c'tor

        public FolderMetaDataIds()
        {

        }

        #endregion

        #region Accessors

        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }
        public int[] MetaIds
        {
            get { return _metaIds; }
            set { _metaIds = value; }
        }
        #endregion
    }
}

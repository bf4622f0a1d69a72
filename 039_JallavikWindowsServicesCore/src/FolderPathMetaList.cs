/*
 * Groups a list of per-file metadata with the folder path and database it belongs to, for
 * serialization.
 */
using System;
using System.Collections.Generic;
using Jallavik.ASM.AssetConfig;

namespace Jallavik.WindowsServices.Core
{
    [Serializable]
    public class FolderPathMetaList
    {
        #region Member variables

        /// <summary>
        /// No constructor creates this list, so MetaDataList is null until a caller assigns one.
        /// </summary>
        private List<MetaDataForFile> _metaDataList;
        private string _folderPath;
        private string _database;

        #endregion

        #region Accessors

        public List<MetaDataForFile> MetaDataList
        {
            set { _metaDataList = value; }
            get { return _metaDataList; }
        }
        public string FolderPath
        {
            set { _folderPath = value; }
            get { return _folderPath; }
        }
		public string Database
        {
            set { _database = value; }
            get { return _database; }
        }

        #endregion
    }
}

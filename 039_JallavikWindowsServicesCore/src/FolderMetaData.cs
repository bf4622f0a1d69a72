/*
 * Serializable carrier describing metadata changes for one folder: the folder ids, the language
 * used to look up meta names, a client id, and three arrays of meta ids grouped as added, removed
 * and updated. It holds no logic; every property reads or writes its field directly, and all
 * fields start at zero or null.
 */
using System;

namespace Jallavik.WindowsServices.Core
{
    /// <summary>
    /// Folder meta data.
    /// </summary>
    [Serializable]
    public class FolderMetaData
    {
        #region Member variables

        private int _actualFolderId;
        private int _folderId;
        private int _languageId;
        /// <summary>
        /// The arrays are stored by reference, so later changes to a passed array show through
        /// here; they stay null until set.
        /// </summary>
        private int[] _addedMetaIds;
        private int[] _removedMetaIds;
        private int[] _updatedMetaIds;
        private string _clientID;

        #endregion

        #region c'tor

        public FolderMetaData()
        {

        }

        #endregion

        #region Accessors

        public int ActualFolderId
        {
            get { return _actualFolderId; }
            set { _actualFolderId = value; }
        }
        public int FolderId
        {
            get { return _folderId;  }
            set { _folderId = value; }
        }
        /// <summary>
        /// Used for server retrieve folder meta names and translations
        /// </summary>
        public int LanguageId
        {
            get { return _languageId; }
            set { _languageId = value;  }
        }
        public int[] AddedMetaIds
        {
            get { return _addedMetaIds; }
            set { _addedMetaIds = value; }
        }
        public int[] RemovedMetaIds
        {
            get { return _removedMetaIds; }
            set { _removedMetaIds = value; }
        }
        public int[] UpdatedMetaIds
        {
            get { return _updatedMetaIds; }
            set { _updatedMetaIds = value; }
        }
        public string ClientID
        {
            get { return _clientID; }
            set { _clientID = value; }
        }

        #endregion
    }
}

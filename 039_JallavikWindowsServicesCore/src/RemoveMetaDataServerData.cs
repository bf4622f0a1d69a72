/*
 * Describes a metadata removal: the inherited update data plus a folder id and a set of meta
 * names. The copy constructor duplicates a request without the two objects sharing a names array.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.WindowsServices.Core
{
    [Serializable]
    public class RemoveMetaDataServerData: UpdateMetaDataServerData
    {
        #region Private Member variables
        private int _folderId;
        private string[] _metaNames;
        #endregion

        #region c'tors

        /// <summary>
        /// Default constructor
        /// </summary>
        public RemoveMetaDataServerData()
            : base()
        {
            // FolderId starts at -1 rather than 0, and MetaNames stays null until assigned.
            _folderId = -1;
            _metaNames = null;
        }

        /// <summary>
        /// Used to make a copy of inheritted data
        /// </summary>
        /// <param name="serverData"></param>
        public RemoveMetaDataServerData(RemoveMetaDataServerData serverData) : base(serverData)
        { 
            // The base copy has already run; MetaNames is then cloned into a new array of the same
            // length, so replacing an element in either array does not affect the other. A null
            // source array leaves the copy's MetaNames null.
            _folderId= serverData._folderId;
            if (serverData.MetaNames != null)
            {
                _metaNames = new string[serverData.MetaNames.Length];
                (serverData.MetaNames).CopyTo(_metaNames, 0);
            }
        }
        #endregion

        #region Accessors

        public int FolderId
        {
            get { return _folderId; }
            set { _folderId = value; }
        }
        public string[] MetaNames
        {
            get { return _metaNames; }
            set { _metaNames = value; }
        }
        #endregion
    }
}

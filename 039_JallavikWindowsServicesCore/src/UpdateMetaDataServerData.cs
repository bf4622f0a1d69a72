/*
 * Extends the metadata value with a previous meta name, a meta id and a folder path for update
 * requests, and offers a copy constructor that RemoveMetaDataServerData builds on.
 */
using System;

namespace Jallavik.WindowsServices.Core
{
    [Serializable]
    public class UpdateMetaDataServerData: MetadataServerData
    {
        #region Private Member variables

        private string _oldMetaName;
        private int _oldMetaID;
        private string _folderPath;

        #endregion

        #region c'tors

        /// <summary>
        /// Default constructor
        /// </summary>
        public UpdateMetaDataServerData():base()
        {
            _oldMetaID = 0;
            _oldMetaName = "";
            _folderPath = "";
            
        }
        /// <summary>
        /// Used to make a copy of inheritted data
        /// </summary>
        /// <param name="metaIn"></param>
        public UpdateMetaDataServerData(UpdateMetaDataServerData metaIn)
        {
            this.ClientID = metaIn.ClientID;
            this.Database = metaIn.Database;
            this.DataType = metaIn.DataType;
            this.JallavikMetaData = metaIn.JallavikMetaData;
            this.FolderPath = metaIn.FolderPath;
            this.Language = metaIn.Language;
            this.MetadataText = metaIn.MetadataText;
            this.MetadataTypeID = metaIn.MetadataTypeID;
            this.MetaID = metaIn.MetaID;
            this.MetaName = metaIn.MetaName;
            this.OldMetaName = metaIn.OldMetaName;
        }
        #endregion

        #region Accessors

        public string OldMetaName
        {
            get { return _oldMetaName; }
            set { _oldMetaName = value; }
        }

        /// <summary>
        /// Backed by _oldMetaID, the same field the copy constructor fills through MetaID.
        /// </summary>
        public int MetaID
        {
            get { return _oldMetaID; }
            set { _oldMetaID = value; }
        }

        public string FolderPath
        {
            get { return _folderPath; }
            set { _folderPath = value; }
        }

        #endregion
    }
}

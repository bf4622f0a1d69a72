/*
 * Serializable value object describing one metadata entry: its type id, language, text, name,
 * client, database, COM variant data type and a Jallavik flag. Its properties are plain get/set
 * with no validation, so null can still be assigned to the strings after construction.
 * UpdateMetaDataServerData and RemoveMetaDataServerData extend it and copy these values through
 * the properties.
 */
using System;
using System.Runtime.InteropServices;

namespace Jallavik.WindowsServices.Core
{
    using VarEnum = System.Runtime.InteropServices.VarEnum;

    /// <summary>
    /// Base metadata value. Strings start empty, not null. Language starts at 1033, the data type
    /// is 4-byte int, and the JallavikMetaData flag is true.
    /// </summary>
    [Serializable]
    public class MetadataServerData
    {
        #region Private Member variables
        private int _metadata_type_id;
        private int _language;
        private string _metadata_text;
        private string _clientID;
        private string _meta_name;
        /// <summary>
        /// Holds a variant type code from System.Runtime.InteropServices, reached through the alias
        /// declared above.
        /// </summary>
        private VarEnum _dataType;
        private string _database;
        /// <summary>
        /// Backs the JallavikMetaData property.
        /// </summary>
        private bool _tellaraMetaData;
        #endregion

        #region c'tors

        /// <summary>
        /// Default constructor
        /// </summary>
        public MetadataServerData()
        {
            _metadata_type_id = 0;
            _language = 1033;
            _metadata_text = "";
            _clientID = "";
            _meta_name = "";
            _dataType = VarEnum.VT_I4;
            _database = "";
            _tellaraMetaData = true;
        }
        #endregion

        #region Accessors

        public int MetadataTypeID
        {
            get { return _metadata_type_id; }
            set { _metadata_type_id = value; }
        }
        public int Language
        {
            get { return _language; }
            set { _language = value; }
        }
        public string MetadataText
        {
            get { return _metadata_text; }
            set { _metadata_text = value; }
        }
        public string ClientID
        {
            get { return _clientID; }
            set { _clientID = value; }
        }
        public string MetaName
        {
            get { return _meta_name; }
            set { _meta_name = value; }
        }
        public VarEnum DataType
        {
            get { return _dataType; }
            set { _dataType = value; }
        }
        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }
        public bool JallavikMetaData
        {
            get { return _tellaraMetaData; }
            set { _tellaraMetaData = value; }
        }
        #endregion
    }
}

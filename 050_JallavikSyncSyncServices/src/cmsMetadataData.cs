using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Jallavik.Sync.SyncServices
{
    using VarEnum = System.Runtime.InteropServices.VarEnum;

    /// <summary>
    /// Database record for a single metadata definition. The defaults are language 1033, an integer
    /// data type, a flag that marks it as the product's own metadata, and restart of the index
    /// service.
    /// </summary>
    public class cmsMetadataServerData
    {
        bool _restartIndexService;
        long _metadata_type_id;
        int _language;
        string _metadata_text;
        string _clientID;
        string _meta_name;
        VarEnum _dataType;
        string _database;
        bool _tellaraMetaData;



        /// <summary>
        /// Initializes a new instance of the <see cref="cmsMetadataServerData"/> class.
        /// </summary>
        public cmsMetadataServerData()
        {
            _metadata_type_id = 0;
            _language = 1033;
            _metadata_text = "";
            _clientID = "";
            _meta_name = "";
            _dataType = VarEnum.VT_I4;
            _database = "";
            _tellaraMetaData = true;
            _restartIndexService = true;
        }


        /// <summary>
        /// Gets or sets a value indicating whether [restart index service].
        /// </summary>
        /// <value><c>true</c> if [restart index service]; otherwise, <c>false</c>.</value>
        public bool RestartIndexService
        {
            get { return _restartIndexService; }
            set { _restartIndexService = value; }
        }

        /// <summary>
        /// Gets or sets the metadata type ID.
        /// </summary>
        /// <value>The metadata type ID.</value>
        public long MetadataTypeID
        {
            get { return _metadata_type_id; }
            set { _metadata_type_id = value; }
        }

        /// <summary>
        /// Gets or sets the language.
        /// </summary>
        /// <value>The language.</value>
        public int Language
        {
            get { return _language; }
            set { _language = value; }
        }

        /// <summary>
        /// Gets or sets the metadata text.
        /// </summary>
        /// <value>The metadata text.</value>
        public string MetadataText
        {
            get
            {
                return _metadata_text;
            }
            set
            {
                _metadata_text = value;
            }
        }

        /// <summary>
        /// Gets or sets the client ID.
        /// </summary>
        /// <value>The client ID.</value>
        public string ClientID
        {
            get { return _clientID; }
            set { _clientID = value; }
        }

        /// <summary>
        /// Gets or sets the name of the meta.
        /// </summary>
        /// <value>The name of the meta.</value>
        public string MetaName
        {
            get { return _meta_name; }
            set { _meta_name = value; }
        }

        /// <summary>
        /// Gets or sets the type of the data.
        /// </summary>
        /// <value>The type of the data.</value>
        public VarEnum DataType
        {
            get { return _dataType; }
            set { _dataType = value; }
        }

        /// <summary>
        /// Gets or sets the database.
        /// </summary>
        /// <value>The database.</value>
        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [jallavik meta data].
        /// </summary>
        /// <value><c>true</c> if [jallavik meta data]; otherwise, <c>false</c>.</value>
        public bool JallavikMetaData
        {
            get { return _tellaraMetaData; }
            set { _tellaraMetaData = value; }
        }

    }

    /// <summary>
    /// Change set of metadata ids for a folder. The arrays start out null, not empty.
    /// </summary>
    public class cmsFolderMetaData
    {
        long _actualFolderId;
        long _folderId;
        
        int _languageId;
        long[] _addedMetaIds;
        long[] _removedMetaIds;
        long[] _updatedMetaIds;
        string _clientID;

        /// <summary>
        /// Gets or sets the actual folder ID relative to folderPath.
        /// </summary>
        /// <value>The actual folder ID.</value>
        public long ActualFolderId
        {
            get { return _actualFolderId; }
            set { _actualFolderId = value; }
        }

        public long FolderId
        {
            get { return _folderId; }
            set { _folderId = value; }
        }

        public int LanguageId
        {
            get { return _languageId; }
            set { _languageId = value; }
        }

        /// <summary>
        /// Gets or sets the added meta ids.
        /// </summary>
        /// <value>The added meta ids.</value>
        public long[] AddedMetaIds
        {
            get { return _addedMetaIds; }
            set { _addedMetaIds = value; }
        }

        /// <summary>
        /// Gets or sets the removed meta ids.
        /// </summary>
        /// <value>The removed meta ids.</value>
        public long[] RemovedMetaIds
        {
            get { return _removedMetaIds; }
            set { _removedMetaIds = value; }
        }

        /// <summary>
        /// Gets or sets the updated meta ids.
        /// </summary>
        /// <value>The updated meta ids.</value>
        public long[] UpdatedMetaIds
        {
            get { return _updatedMetaIds; }
            set { _updatedMetaIds = value; }
        }

        public string ClientID
        {
            get { return _clientID; }
            set { _clientID = value; }
        }
    }

    public class cmsFolderMetaDataWithDb : cmsFolderMetaData
    {
        string _database;
        
        public cmsFolderMetaDataWithDb()
        {
        }
        
        /// <summary>
        /// Copies field by field. The id arrays are shared with the source, not cloned, and
        /// Database is left null.
        /// </summary>
        public cmsFolderMetaDataWithDb(cmsFolderMetaData metaData)
        {
            ActualFolderId  = metaData.ActualFolderId;
            AddedMetaIds    = metaData.AddedMetaIds;
            ClientID        = metaData.ClientID;
            FolderId        = metaData.FolderId;
            LanguageId      = metaData.LanguageId;
            RemovedMetaIds  = metaData.RemovedMetaIds;
            UpdatedMetaIds  = metaData.UpdatedMetaIds;
        }

        /// <summary>
        /// Gets or sets the database.
        /// </summary>
        /// <value>The name of the database.</value>
        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }

        
    }

    /// <summary>
    /// Folder metadata with a database name and a flat list of meta ids.
    /// </summary>
    public class FolderMetaDataIds : cmsFolderMetaData
    {


        string _database;
        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }

        long[] _metaIds;
        public long[] MetaIds
        {
            get { return _metaIds; }
            set { _metaIds = value; }
        }
    }
    public class FolderPathMetaList
    {
        List<ASM.AssetConfig.MetaDataForFile> _metaDataList;
        public List<ASM.AssetConfig.MetaDataForFile> MetaDataList
        {
            get
            {
                return _metaDataList;
            }
            set
            {
                _metaDataList = value;
            }
        }

        string _folderPath;
        public string FolderPath
        {
            get
            {
                return _folderPath;
            }
            set
            {
                _folderPath = value;
            }
        }
        string _database;
        public string Database
        {
            get
            {
                return _database;
            }
            set
            {
                _database = value;
            }
        }
    }
    /// <summary>
    /// Remove request for a folder; a FolderId of -1 means no folder has been set.
    /// </summary>
    public class cmsRemoveMetaDataServerData:cmsUpdateMetaDataServerData 
    {
        long _folderId;
        string[] _metaNames;

        public cmsRemoveMetaDataServerData()
        {
            _folderId = -1;
            _metaNames = null;

        }

        /// <summary>
        /// MetaNames is cloned, so changing the copy does not affect the source; a null array stays
        /// null.
        /// </summary>
        public cmsRemoveMetaDataServerData(cmsRemoveMetaDataServerData serverData)
            : base(serverData)
        {
            _folderId = serverData._folderId;
            if (serverData.MetaNames != null)
            {
                _metaNames = new string[serverData.MetaNames.Length];
                serverData.MetaNames.CopyTo(_metaNames, 0);
            }

        }
        public long FolderId
        {
            get { return _folderId; }
            set { _folderId = value; }
        }

        public string[] MetaNames
        {
            get { return _metaNames; }
            set { _metaNames = value; }
        }
    }
    public class cmsUpdateMetaDataServerData:cmsMetadataServerData 
    {
        string _oldMetaName;
        long _oldMetaID;
        string _folderPath;

        public cmsUpdateMetaDataServerData()
            : base()
        {
            _oldMetaID = 0;
            _oldMetaName = "";
            _folderPath = "";
        }

        /// <summary>
        /// Does not chain to the base defaults, so RestartIndexService takes the source's value
        /// only through the default constructor, which sets it true. It is not copied from metaIn.
        /// </summary>
        public cmsUpdateMetaDataServerData(cmsUpdateMetaDataServerData metaIn)
        {
            ClientID = metaIn.ClientID;
            Database = metaIn.Database;
            DataType = metaIn.DataType;
            JallavikMetaData = metaIn.JallavikMetaData;
            FolderPath = metaIn.FolderPath;
            Language = metaIn.Language;
            MetadataText = metaIn.MetadataText;
            MetadataTypeID = metaIn.MetadataTypeID;
            MetaID = metaIn.MetaID;
            MetaName = metaIn.MetaName;
            OldMetaName = metaIn.OldMetaName;
        }

        /// <summary>
        /// Gets or sets the name of the old meta.
        /// </summary>
        /// <value>The name of the old meta.</value>
        public string OldMetaName
        {
            get { return _oldMetaName; }
            set { _oldMetaName = value; }
        }

        /// <summary>
        /// Gets or sets the meta ID.
        /// </summary>
        /// <value>The old meta ID.</value>
        public long MetaID
        {
            get { return _oldMetaID; }
            set { _oldMetaID = value; }
        }
        /// <summary>
        /// Gets or sets the folder path.
        /// </summary>
        /// <value>The folder path.</value>
        public string FolderPath
        {
            get { return _folderPath; }
            set { _folderPath = value; }
        }
       
    }

    /// <summary>
    /// Database row for PDF publishing of an asset. A new instance is marked notUploaded and
    /// stamped with the current UTC time.
    /// </summary>
    public class PdfFileManagerData
    {
        string _id;
        string _assetID;
        string _clientID;
        string _path;
        PublishPDFProgress _pdfProgress;
        DateTime _dateModified;
        string _assetFileName;

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfFileManagerData"/> class.
        /// </summary>
        public PdfFileManagerData()
        {
            _id = "";
            _assetID = "";
            _clientID = "";
            _dateModified = DateTime.UtcNow;
            _path = "";
            _pdfProgress = PublishPDFProgress.notUploaded;
            _assetFileName = "";
        }

        /// <summary>
        /// Gets or sets the ID.
        /// </summary>
        /// <value>The ID.</value>
        public string ID
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Gets or sets the asset ID.
        /// </summary>
        /// <value>The asset ID.</value>
        public string AssetID
        {
            get { return _assetID; }
            set { _assetID = value; }
        }

        /// <summary>
        /// Gets or sets the client ID.
        /// </summary>
        /// <value>The client ID.</value>
        public string ClientID
        {
            get { return _clientID; }
            set { _clientID = value; }
        }

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        /// <value>The path.</value>
        public string Path
        {
            get { return _path; }
            set { _path = value; }
        }

        /// <summary>
        /// Gets or sets the PDF progress.
        /// </summary>
        /// <value>The progress.</value>
        public PublishPDFProgress PdfProgress
        {
            get { return _pdfProgress; }
            set { _pdfProgress = value; }
        }


        /// <summary>
        /// Gets or sets the date modified.
        /// </summary>
        /// <value>The date modified.</value>
        public DateTime DateModified
        {
            get
            {
                return _dateModified;
            }
            set
            {
                _dateModified = value;
            }
        }

        /// <summary>
        /// Gets or sets the asset file name.
        /// </summary>
        /// <value>The asset file name.</value>
        public string AssetFileName
        {
            get
            {
                return _assetFileName;
            }
            set
            {
                _assetFileName = value;
            }
        }

        /// <summary>
        /// Writes the given progress to the stored procedure for this record's id. It stamps the
        /// current UTC time but does not change _pdfProgress or _dateModified on this object.
        /// </summary>
        public void UpdatePublishPDFProgress(PublishPDFProgress progress, string database)
        {
            Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            Microsoft.Practices.EnterpriseLibrary.Data.Database db = factory.Create(database);

            System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("update_pubpdfprog");
            
            db.AddInParameter(dbCommand, "inId", System.Data.DbType.String, this._id);
            db.AddInParameter(dbCommand, "inPublishPdfProgress", System.Data.DbType.String, progress);
            db.AddInParameter(dbCommand, "inDateModified", System.Data.DbType.DateTime, DateTime.UtcNow);
            db.ExecuteNonQuery(dbCommand);
        }

        /// <summary>
        /// Loads this object's fields from the first row returned for AssetID. If no row comes
        /// back, the fields keep their earlier values.
        /// </summary>
        public void GetAssetDataForID(string database)
        {
            Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            Microsoft.Practices.EnterpriseLibrary.Data.Database db = factory.Create(database);

            System.Data.Common.DbCommand sp = db.GetStoredProcCommand("get_asset_recforid");
            db.AddInParameter(sp, "inAssetId", System.Data.DbType.String, this._assetID);

            System.Data.IDataReader dr = null;
            try
            {
                using (dr = db.ExecuteReader(sp))
                {
                    if (dr.Read())
                    {
                        CopyPdfFileManagerData(dr);
                    }
                }
                // Clearing the reader after the using block has disposed it stops the finally
                // block from closing it a second time.
                dr = null;
            }
            catch (Exception ex)
            {
                // The Log Policy decides whether the exception is rethrown or swallowed once it is
                // logged.
                if (Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy"))
                {
                    throw;
                }
            }
            finally
            {
                if (dr != null)
                {
                    dr.Close();
                    dr = null;
                }
            }
        }

        public PdfFileManagerData(System.Data.IDataReader dataReader)
        {
            CopyPdfFileManagerData(dataReader);
        }


        /// <summary>
        /// Reads columns by position: 0 id, 1 asset id, 2 path, 3 progress text (null means
        /// notUploaded), 4 date modified. A change to the procedure's column order breaks this.
        /// Errors are passed to Log Policy, which may leave the object partly filled.
        /// </summary>
        private void CopyPdfFileManagerData(System.Data.IDataReader dataReader)
        {
            try
            {

                this._id = dataReader.GetString(0);
                this._assetID = dataReader.GetString(1);
                this._path = dataReader.GetString(2);

                if (dataReader.IsDBNull(3))
                {
                    this._pdfProgress = PublishPDFProgress.notUploaded;
                }
                else
                {
                    this._pdfProgress =
                        (PublishPDFProgress)ASM.AssetConfig.DataUtil.StringToEnum(typeof(PublishPDFProgress),
                                                                                       dataReader.GetString(3));
                }

                this._dateModified = dataReader.GetDateTime(4);
            }
            catch (Exception ex)
            {
                if (Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy"))
                {
                    throw;
                }
            }
        }
    }

    /// <summary>
    /// Reads every PDF-publishing row that matches the given progress and asset id.
    /// </summary>
    class PdfFileManagerDataList
    {
        List<PdfFileManagerData> fileManagerDataList;

        public PdfFileManagerDataList()
        {
        }

        /// <summary>
        /// Gets the pdf file manager data list.
        /// </summary>
        /// <returns></returns>
        public List<PdfFileManagerData> GetPdfFileManagerDataList(PublishPDFProgress progress, string database, string assetId)
        {
            PdfFileManagerData fileManagerData = null;
            Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            Microsoft.Practices.EnterpriseLibrary.Data.Database db = factory.Create(database);
            System.Data.Common.DbCommand sp = null;

            sp = db.GetStoredProcCommand("get_asset_reclistpdfupload");
            fileManagerDataList = new List<PdfFileManagerData>();

            db.AddInParameter(sp, "inPublishPdfProgress", System.Data.DbType.String, progress);
            db.AddInParameter(sp, "inAssetId", System.Data.DbType.String, assetId);

            System.Data.IDataReader dr = null;
            try
            {
                dr = db.ExecuteReader(sp);
                while (dr.Read())
                {
                    fileManagerData = new PdfFileManagerData(dr);
                    fileManagerDataList.Add(fileManagerData);
                }
            }
            catch (Exception ex)
            {
                // A swallowed exception returns the rows read up to that point.
                if (Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Throw Policy"))
                {
                    throw;
                }
            }
            finally
            {
                if (dr != null)
                {
                    dr.Close();
                    dr = null;
                }
            }
            return fileManagerDataList;
        }
    }
}

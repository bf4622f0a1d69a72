/*
 * Defines the per-row records of sync work: ContentKey holds a content id and a language id, both
 * starting at -1, and ContentActionKey extends it with the action read from a work row plus
 * site-wide settings such as paths, SMTP values and the database name. ContentActionKeyList fills
 * these objects column by column from a data reader and copies the same site settings onto every
 * key it builds, so each key carries what is needed to process one action by itself. Both types
 * are marked Serializable, so all their private fields travel with them.
 */
using System;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class ContentKey
    {
        private long _contentID;
        private int _contentLanguage;

        /// <summary>
        /// Sets both ids to -1 so a key whose reader columns were NULL can be told apart from a
        /// real id; ContentActionKeyList overwrites these only when the column has a value, so -1
        /// survives for a NULL content or language.
        /// </summary>
        public ContentKey()
        {
            this.ContentID = -1;
            this.ContentLanguage = -1;
        }
        /// <summary>
        /// Represents the Id of the content
        /// </summary>
        public long ContentID
        {
            get { return _contentID; }
            set { _contentID = value; }
        }

        /// <summary>
        /// Represents the language id of the content
        /// </summary>
        public int ContentLanguage
        {
            get { return _contentLanguage; }
            set { _contentLanguage = value; }
        }
    }

    /// <summary>
    /// Fields fall into two groups: ActionID through ContentType, FolderId and DateModified come
    /// from one work row, while PhysicalPath, AssetLocation, PrivateAssetLocation, the SMTP values,
    /// WebConfigSitePath and Database are per-site values that ContentActionKeyList sets alike on
    /// every key.
    /// </summary>
    [Serializable]
    public class ContentActionKey : ContentKey
    {
        private Jallavik.ASM.AssetConfig.ActionToPerform _performAction;
        private int _action_id;
        private string _action_status;
        private int _action_priority;
        private string _server_id;
        private string _asset_id;
        private int _content_type;
        private string _physicalPath;
        private string _assetLocation;
        private string _privateAssetLocation;
        private string _uploadedFilesLocation;
        private string _smtpServer;
        private int _smtpPort;
        private string _smtpUsername;
        private string _smtpPassword;
        private string _WebConfigSitePath;
        private string _database;
        private DateTime _dateModified;
        private long _folder_id;

        /// <summary>
        /// Comes from an integer column cast straight to the enum, so a number with no matching
        /// member is kept as is rather than rejected.
        /// </summary>
        public Jallavik.ASM.AssetConfig.ActionToPerform PerformAction
        {
            get { return _performAction; }
            set { _performAction = value; }
        }

        public int ActionID
        {
            get { return _action_id; }
            set { _action_id = value; }
        }

        public string ActionStatus
        {
            get { return _action_status; }
            set { _action_status = value; }
        }

        public int ActionPriority
        {
            get { return _action_priority; }
            set { _action_priority = value; }
        }

        public string ServerID
        {
            get { return _server_id; }
            set { _server_id = value; }
        }

        public string AssetID
        {
            get { return _asset_id; }
            set { _asset_id = value; }
        }

        public int ContentType
        {
            get { return _content_type; }
            set { _content_type = value; }
        }

        public string PhysicalPath
        {
            get { return _physicalPath; }
            set { _physicalPath = value; }
        }

        public string AssetLocation
        {
            get { return _assetLocation; }
            set { _assetLocation = value; }
        }

        public string PrivateAssetLocation
        {
            get { return _privateAssetLocation; }
            set { _privateAssetLocation = value; }
        }

        public string UploadedFilesLocation
        {
            get { return _uploadedFilesLocation; }
            set { _uploadedFilesLocation = value; }
        }

        public string SMTPServer
        {
            get { return _smtpServer; }
            set { _smtpServer = value; }
        }

        public int SMTPPort
        {
            get { return _smtpPort; }
            set { _smtpPort = value; }
        }

        public string SMTPUsername
        {
            get { return _smtpUsername; }
            set { _smtpUsername = value; }
        }

        public string SMTPPassword
        {
            get { return _smtpPassword; }
            set { _smtpPassword = value; }
        }

        public string WebConfigSitePath
        {
            get { return _WebConfigSitePath; }
            set { _WebConfigSitePath = value; }
        }

        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }

        public DateTime DateModified
        {
            get { return _dateModified; }
            set { _dateModified = value; }
        }

        /// <summary>
        /// Left at 0 when the reader's folder column is NULL, unlike ContentPrivateKey.FolderID,
        /// which starts at -1.
        /// </summary>
        public long FolderId
        {
            get { return _folder_id; }
            set { _folder_id = value; }
        }
    }
}

/*
 * Extends ContentKey with a folder id, asset id and content type, defaulting to -1, null and 1 on
 * top of the base class's -1 content and language ids.
 */
using System;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public class ContentPrivateKey : ContentKey
    {
        private long _folderId;
        private string _assetId;
        private int _contenttype;

        public ContentPrivateKey()
        {
            _folderId = -1;
            _assetId = null;
            _contenttype = 1;
        }

        public long FolderID
        {
            get { return _folderId; }
            set { _folderId = value; }
        }

        public string AssetID
        {
            get { return _assetId; }
            set { _assetId = value; }
        }

        public int ContentType
        {
            get { return _contenttype; }
            set { _contenttype = value; }
        }
    }
}

/*
 * Defines the criteria that identify one item to sync: FolderContentCriteriaBase holds folder id,
 * path and parent folder ids, and ContentSyncCriteria adds content id, language, asset and file
 * details. CreateInstance builds one from optional values, while UpdateState calls Reset and then
 * refills it from a core-service ContentIdentifier. ContentFilterEntity is the UGC scope query's
 * row type.
 */
namespace Jallavik.FileSync.Common {
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetContentsForUGCScopeParameter : QueryParameter {
    }


    [Serializable]
    [DataContract]
    public class FolderContentCriteriaBase {
        /// <summary>
        /// The list is made here so objects built with new can be cleared or filled without a null
        /// check; CreateInstance and UpdateState may later swap in another list.
        /// </summary>
        protected FolderContentCriteriaBase() {
            this.ParentFolderIds = new System.Collections.Generic.List<long>();
        }

        [DataMember]
        public System.Collections.Generic.List<long> ParentFolderIds {
            get;
            set;
        }

        [DataMember]
        public long FolderId {
            get;
            set;
        }

        [DataMember]
        public string FolderPath {
            get;
            set;
        }
    }

    [Serializable]
    [DataContract]
    public class ContentSyncCriteria : FolderContentCriteriaBase {
        public ContentSyncCriteria() {
        }

        /// <summary>
        /// An overload, not an override, so it runs only when the argument's static type is
        /// ContentSyncCriteria; object.Equals, GetHashCode and hash-based collections keep
        /// reference semantics.
        /// </summary>
        public bool Equals(ContentSyncCriteria compared) {
            return ObjectComparer<ContentSyncCriteria>.SimpleObjectCompare(this, compared);
        }

        [DataMember]
        public long ContentId {
            get;
            set;
        }

        [DataMember]
        public int ContentLanguage {
            get;
            set;
        }

        [DataMember]
        public bool IsAsset {
            get;
            set;
        }

        /// <summary>
        /// Nullable: CreateInstance leaves it null when no type is given, whereas Reset and
        /// UpdateState set UnSpecified, so both values can mean no file type.
        /// </summary>
        [DataMember]
        public FolderToSync? FileFolderType {
            get;
            set;
        }

        [DataMember]
        public string FileRelativeUrl {
            get;
            set;
        }

        [DataMember]
        public string AssetID {
            get;
            set;
        }

        [DataMember]
        public string AssetVersion {
            get;
            set;
        }

        /// <summary>
        /// Null arguments leave the property at its default, e.g. CreateInstance(5, null, 7) gives
        /// ContentId 5, ContentLanguage 0, FolderId 7, IsAsset false and an empty parent list.
        /// </summary>
        public static ContentSyncCriteria CreateInstance(
                    long? contentId,
                    int? contentLanguage,
                    long? folderId,
                    string folderPath = null,
                    bool? isAsset = null,
                    string assetID = null,
                    string assetVersion = null,
                    System.Collections.Generic.List<long> parentFolderIds = null,
                    FolderToSync? fileFolderType = null,
                    string fileRelativeUrl = null) {

            ContentSyncCriteria result =
                new ContentSyncCriteria() {
                    FolderPath = folderPath,
                    AssetID = assetID,
                    AssetVersion = assetVersion,
                    FileRelativeUrl = fileRelativeUrl
                };

            if (contentId.HasValue) {
                result.ContentId = contentId.Value;
            }

            if (contentLanguage.HasValue) {
                result.ContentLanguage = contentLanguage.Value;
            }

            if (isAsset.HasValue) {
                result.IsAsset = isAsset.Value;
            }

            if (folderId.HasValue) {
                result.FolderId = folderId.Value;
            }

            // A non-empty list is kept by reference, not copied, so a later Reset also empties the
            // caller's list; a null or empty list keeps the constructor's own list.
            if ((parentFolderIds != null) && (parentFolderIds.Count > 0)) {
                result.ParentFolderIds = parentFolderIds;
            }

            if (fileFolderType.HasValue) {
                result.FileFolderType = fileFolderType.Value;
            }

            return result;
        }

        public override string ToString() {
            // Shows only content id and language, e.g. "[42, 1033]", so criteria that differ in
            // asset or folder print alike.
            return string.Format("[{0}, {1}]", this.ContentId, this.ContentLanguage);
        }

        public string GetState() {
            return StateExtractor.GetPropertyValues(this, 1000, 2); // maxNestedDepth:2
        }

        /// <summary>
        /// FileFolderType becomes UnSpecified rather than null, and ParentFolderIds is cleared in
        /// place, not replaced.
        /// </summary>
        public void Reset() {
            this.ContentId = 0L;
            this.ContentLanguage = 0;
            this.IsAsset = false;
            this.AssetID = null;
            this.AssetVersion = null;
            this.FileRelativeUrl = null;
            this.FileFolderType = FolderToSync.UnSpecified;
            this.FolderId = 0L;
            this.FolderPath = null;
            this.ParentFolderIds.Clear();
        }

        public void UpdateState(Jallavik.Cms.CoreService.ContentIdentifier identifier) {
            // Resetting first means a null identifier, or one missing an aspect, leaves those
            // properties at defaults instead of values from an earlier call.
            this.Reset();

            if (identifier == null)
                return;

            if (identifier.ContentId.HasValue)
                this.ContentId = identifier.ContentId.Value;

            if (identifier.ContentLanguage.HasValue)
                this.ContentLanguage = identifier.ContentLanguage.Value;

            if (identifier.IsAsset.HasValue)
                this.IsAsset = identifier.IsAsset.Value;

            this.AssetID = null;
            this.AssetVersion = null;
            if (identifier.AssetAspect != null) {
                this.AssetID = identifier.AssetAspect.AssetId;
                this.AssetVersion = identifier.AssetAspect.AssetVersion;
            }

            this.FileRelativeUrl = null;
            this.FileFolderType = FolderToSync.UnSpecified;
            if (identifier.FileAspect != null) {
                this.FileRelativeUrl = identifier.FileAspect.FileRelativeUrl;
                this.FileFolderType = APIEnumConverter.Convert(identifier.FileAspect.FileFolderType);
            }

            this.FolderId = 0L;
            this.FolderPath = null;
            if (identifier.FolderAspect != null) {
                if (identifier.FolderAspect.FolderId.HasValue)
                    this.FolderId = identifier.FolderAspect.FolderId.Value;

                this.FolderPath = identifier.FolderAspect.FolderPath;

                // When Safe.List accepts the ids, they are copied into a new list, so this object
                // stops sharing its list with the identifier or any earlier caller.
                if (Jallavik.Sync.Framework.Safe.List(identifier.FolderAspect.ParentFolderIds))
                    this.ParentFolderIds = System.Linq.Enumerable.ToList(identifier.FolderAspect.ParentFolderIds);
            }
        }
    }

    [Serializable]
    [DataContract]
    public class ContentFilterEntity : ContentSyncCriteria {
        public ContentFilterEntity() {
        }
    }

    [Serializable]
    [DataContract]
    public class GetContentsForUGCScopeResult : QueryResult<ContentFilterEntity> {
        public GetContentsForUGCScopeExecutionResult GetExecutionResult() {
            GetContentsForUGCScopeExecutionResult result;

            bool isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out result);

            return (isParseable) ? result : GetContentsForUGCScopeExecutionResult.UnParseable;
        }
    }
}

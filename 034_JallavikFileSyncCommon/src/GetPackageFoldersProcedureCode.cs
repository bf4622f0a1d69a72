/*
 * Defines FolderSyncCriteria, which names a folder to sync by id, path and parent folder ids, and
 * PackageFoldersEntity, its row form for a package-folders query taking package XML. Instances
 * come from CreateInstance, or are refilled by UpdateState from a core-service FolderIdentifier
 * after a Reset. The result wrapper maps the raw status to a typed enum.
 */
namespace Jallavik.FileSync.Common {
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class GetPackageFoldersParameter : QueryParameter {
        [DataMember]
        public string PackageXML {
            get;
            set;
        }
    }


    [Serializable]
    [DataContract]
    public class FolderSyncCriteria : FolderContentCriteriaBase {
        public FolderSyncCriteria() {
        }

        public static FolderSyncCriteria CreateInstance(
                    long? folderId,
                    string folderPath,
                    System.Collections.Generic.List<long> parentFolderIds = null
                    ) {
            FolderSyncCriteria result =
                new FolderSyncCriteria() {
                    FolderPath = folderPath
                };

            if (folderId.HasValue) {
                result.FolderId = folderId.Value;
            }

            // A non-empty list is kept by reference, so a later Reset also clears the caller's
            // list; a null or empty list keeps the constructor's empty list.
            if ((parentFolderIds != null) && (parentFolderIds.Count > 0)) {
                result.ParentFolderIds = parentFolderIds;
            }

            return result;
        }

        /// <summary>
        /// The parent list is cleared in place, not replaced by a new list.
        /// </summary>
        public void Reset() {
            this.FolderId = 0L;
            this.FolderPath = null;
            this.ParentFolderIds.Clear();
        }

        public void UpdateState(Jallavik.Cms.CoreService.FolderIdentifier identifier) {
            // Resetting first means a null identifier leaves id 0, a null path and an empty list.
            this.Reset();

            if (identifier == null)
                return;

            if (identifier.FolderId.HasValue)
                this.FolderId = identifier.FolderId.Value;

            this.FolderPath = identifier.FolderPath;

            // The ids are copied into a new list, so the identifier's collection is not shared.
            if (Jallavik.Sync.Framework.Safe.List(identifier.ParentFolderIds))
                this.ParentFolderIds = System.Linq.Enumerable.ToList(identifier.ParentFolderIds);
        }

        public override string ToString() {
            // Renders id then path, e.g. folder 7 with path A gives "[7, A]"; a null path prints
            // as empty text.
            return string.Format("[{0}, {1}]", this.FolderId, this.FolderPath);
        }
    }

    [Serializable]
    [DataContract]
    public class PackageFoldersEntity : FolderSyncCriteria {
        public PackageFoldersEntity() {
        }
    }
        
    [Serializable]
    [DataContract]
    public class GetPackageFoldersResult : QueryResult<PackageFoldersEntity> {        
        public GetPackageFoldersExecutionResult GetExecutionResult() {
            GetPackageFoldersExecutionResult result;

            bool isParseable = Enum.TryParse(this.RawExecutionResult.ToString(), true, out result);

            return (isParseable) ? result : GetPackageFoldersExecutionResult.UnParseable;
        }
    }
}

using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// What an entity sync (content, folder, taxonomy, template file) carries: the profile it runs
    /// under and the criteria that select the entities.
    /// </summary>
    [DataContract]
    [Serializable]
    public abstract class BaseSyncEnvelope<T> where T : class, new()
    {
        protected List<T> _criteriaList;

        [DataMember]
        public SyncProfileActions SyncProfile { get; set; }

        [DataMember]
        public List<T> CriteriaList
        {
            get { return _criteriaList; }
            set { _criteriaList = value; }
        }

        /// <summary>The request state of the profile the envelope runs under.</summary>
        public ESyncRequestState RequestState
        {
            get { return this.SyncProfile == null ? null : this.SyncProfile.RequestState; }
        }

        /// <summary>Gives a missing profile or criteria list an empty one.</summary>
        public void Initialize()
        {
            if (this.SyncProfile == null)
            {
                this.SyncProfile = new SyncProfileActions();
            }

            if (_criteriaList == null)
            {
                _criteriaList = new List<T>();
            }
        }

        /// <summary>Throws when the envelope has no profile or no criteria.</summary>
        public virtual void Validate()
        {
            if (this.SyncProfile == null)
            {
                throw new ArgumentNullException("SyncProfile", "SyncProfile cannot be NULL.");
            }

            if (!Safe.List(_criteriaList))
            {
                throw new ArgumentNullException("CriteriaList", "CriteriaList cannot be NULL or empty.");
            }
        }
    }

    /// <summary>A content sync: the content items (id and language) to sync.</summary>
    [DataContract]
    [Serializable]
    public class ContentSyncEnvelope : BaseSyncEnvelope<ContentSyncCriteria>, ICloneable
    {
        public ContentSyncEnvelope()
        {
            this.Initialize();
        }

        public ContentSyncEnvelope(SyncProfileActions profile, List<ContentSyncCriteria> criteria)
        {
            this.SyncProfile = profile;
            this.CriteriaList = criteria;
            this.Initialize();
        }

        /// <summary>Adds a content item to sync; the arguments are those of ContentSyncCriteria.CreateInstance.</summary>
        public void AddCriteria(long? contentId, int? contentLanguage, long? folderId, string folderPath, bool? isAsset = null, string assetID = null,
            string assetVersion = null, List<long> parentFolderIds = null, FolderToSync? fileFolderType = null, string fileRelativeUrl = null)
        {
            this.Initialize();
            _criteriaList.Add(ContentSyncCriteria.CreateInstance(contentId, contentLanguage, folderId, folderPath, isAsset, assetID, assetVersion, parentFolderIds, fileFolderType, fileRelativeUrl));
        }

        /// <summary>Set once the global sync flag of the content has been checked (and to its result).</summary>
        [DataMember]
        public bool? GlobalFlagValidated { get; set; }

        public List<Jallavik.Cms.CoreService.ContentIdentifier> CreateContentIdentifiers()
        {
            return this.CriteriaList.Select(p => APITypeConverter.Convert(p)).ToList();
        }

        /// <summary>
        /// Takes back the contents the sync strategies left in the details; an explicit false in
        /// PropagateStateChanges keeps the envelope as it is.
        /// </summary>
        public void UpdateState(Jallavik.Cms.CoreService.SyncSpecificDetails details)
        {
            if (details == null || details.PropagateStateChanges == false || details.SyncedContents == null)
            {
                return;
            }

            this.CriteriaList = details.SyncedContents.Select(p => APITypeConverter.Convert(p)).ToList();
        }

        public object Clone()
        {
            return this.MemberwiseClone();
        }
    }

    /// <summary>A folder sync: the folders to sync.</summary>
    [DataContract]
    [Serializable]
    public class FolderSyncEnvelope : BaseSyncEnvelope<FolderSyncCriteria>, ICloneable
    {
        public FolderSyncEnvelope()
        {
            this.Initialize();
        }

        public FolderSyncEnvelope(SyncProfileActions profile, List<FolderSyncCriteria> criteria)
        {
            this.SyncProfile = profile;
            this.CriteriaList = criteria;
            this.Initialize();
        }

        /// <summary>Adds a folder to sync.</summary>
        public void AddCriteria(long? folderId, string folderPath)
        {
            this.Initialize();
            _criteriaList.Add(FolderSyncCriteria.CreateInstance(folderId, folderPath));
        }

        /// <summary>Set once the global sync flag of the folders has been checked (and to its result).</summary>
        [DataMember]
        public bool? GlobalFlagValidated { get; set; }

        public List<Jallavik.Cms.CoreService.FolderIdentifier> CreateFolderIdentifiers()
        {
            return this.CriteriaList.Select(p => APITypeConverter.Convert(p)).ToList();
        }

        /// <summary>
        /// Takes back the folders the sync strategies left in the details; an explicit false in
        /// PropagateStateChanges keeps the envelope as it is.
        /// </summary>
        public void UpdateState(Jallavik.Cms.CoreService.SyncSpecificDetails details)
        {
            if (details == null || details.PropagateStateChanges == false || details.SyncedFolders == null)
            {
                return;
            }

            this.CriteriaList = details.SyncedFolders.Select(p => APITypeConverter.Convert(p)).ToList();
        }

        public object Clone()
        {
            return this.MemberwiseClone();
        }
    }

    /// <summary>A template file sync: the files and folders under the site's template folder to sync.</summary>
    [DataContract]
    [Serializable]
    public class TemplateFileSyncEnvelope : BaseSyncEnvelope<TemplateFileSyncCriteria>, ICloneable
    {
        public TemplateFileSyncEnvelope()
        {
            this.Initialize();
        }

        public TemplateFileSyncEnvelope(SyncProfileActions profile, TemplateFileSyncCriteria criteria)
        {
            this.SyncProfile = profile;
            this.CriteriaList = new List<TemplateFileSyncCriteria>();
            if (criteria != null)
            {
                this.CriteriaList.Add(criteria);
            }

            this.Initialize();
        }

        /// <summary>The one criteria of the envelope (a template file sync carries a single set of paths).</summary>
        public TemplateFileSyncCriteria Criteria
        {
            get
            {
                this.Initialize();
                if (this.CriteriaList.Count == 0)
                {
                    this.CriteriaList.Add(new TemplateFileSyncCriteria());
                }

                return this.CriteriaList[0];
            }
        }

        /// <summary>Adds template files to sync, by local path.</summary>
        public void AddCriteria(List<string> files)
        {
            if (files != null)
            {
                this.Criteria.LocalFilePaths.AddRange(files);
            }
        }

        public Jallavik.Cms.CoreService.TemplateFileIdentifiers CreateTemplateFileIdentifiers()
        {
            var identifiers = new Jallavik.Cms.CoreService.TemplateFileIdentifiers();
            foreach (TemplateFileSyncCriteria criteria in this.CriteriaList)
            {
                if (Safe.List(criteria.LocalFilePaths))
                {
                    identifiers.LocalFilePaths.AddRange(criteria.LocalFilePaths);
                }

                if (Safe.List(criteria.LocalFolderPaths))
                {
                    identifiers.LocalFolderPaths.AddRange(criteria.LocalFolderPaths);
                }
            }

            return identifiers;
        }

        /// <summary>
        /// Takes back the template files the sync strategies left in the details; an explicit
        /// false in PropagateStateChanges keeps the envelope as it is.
        /// </summary>
        public void UpdateState(Jallavik.Cms.CoreService.SyncSpecificDetails details)
        {
            if (details == null || details.PropagateStateChanges == false || details.SyncedTemplateFiles == null)
            {
                return;
            }

            this.CriteriaList.Clear();
            this.Criteria.LocalFilePaths = new List<string>(details.SyncedTemplateFiles.LocalFilePaths ?? new List<string>());
            this.Criteria.LocalFolderPaths = new List<string>(details.SyncedTemplateFiles.LocalFolderPaths ?? new List<string>());
        }

        public object Clone()
        {
            return this.MemberwiseClone();
        }
    }
}

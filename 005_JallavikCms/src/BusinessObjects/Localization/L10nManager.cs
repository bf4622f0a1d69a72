using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Localization;
using Jallavik.Cms.LocalizationJobDataSetTableAdapters;

using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    ///  Business Object for localization services 
    /// </summary>
    public class L10nManager : ILocalizationManager, ICmsObject
    {
        #region - Private Members

        // Request Info
        private EkRequestInformation requestInfo;

        // The base path of the flag image cache directory.
        private string methodGetFlagUrlCacheFlagBasePath = string.Empty;
        
        // Extensible Object; created on-demand.
        private LocalizationJobFactory objJobFactory;

        // Access to languages
        private Jallavik.Cms.DataIO.LocaleDal dal;
        /// <summary>
        /// Created on first access and then kept, so one data-access object is shared by all flag
        /// lookups on this manager.
        /// </summary>
        private Jallavik.Cms.DataIO.LocaleDal LocDal
        {
            get
            {
                if (dal == null)
                {
                    return dal = new Jallavik.Cms.DataIO.LocaleDal(requestInfo);
                }
                else
                {
                    return dal;
                }
            }
        }

        internal Jallavik.Cms.DataIO.ReportingDal reportingDal;
        /// <summary>
        /// Internal and lazily created like LocDal, so reporting calls do not build a data-access
        /// object until one is needed.
        /// </summary>
        internal Jallavik.Cms.DataIO.ReportingDal ReportingDal
        {
            get
            {
                if( reportingDal== null)
                {
                  return reportingDal = new Jallavik.Cms.DataIO.ReportingDal(requestInfo);  
                }
                else
                {
                    return reportingDal;
                }
            }
        }

        #endregion

        #region - Constructors

        /// <summary>
        /// Constructor - sets the private request info member
        /// </summary>
        /// <param name="reqInfo">EkRequestInformation</param>
        public L10nManager(EkRequestInformation reqInfo)  
        {
            this.requestInfo = reqInfo;
            // The field is passed by reference, so validation can replace the stored request
            // information with a different instance.
            EkRequestInformation.ValidateRI(ref requestInfo);
        }

        #endregion

        #region - Localization Job API
        public LocalizationJobDataSet.LocalizationJobDataTable GetJobs()
        {
            // Every job query goes through Ensure, so the license check for the translation
            // feature runs before the first database access.
            Ensure(ref this.objJobFactory);
            // Only jobs belonging to the current user are returned; CancelJob and DeleteJob depend
            // on this to limit their scope.
            return objJobFactory.JobTableAdapter.GetDataByUserID(requestInfo.UserId);
        }

        public LocalizationJobDataSet.LocalizationJobDataTable GetJobs(long parentJobID)
        {
            Ensure(ref this.objJobFactory);
            return objJobFactory.JobTableAdapter.GetDataByParentJobID(parentJobID);
        }

        public LocalizationJobDataSet.LocalizationJobRow GetJobByID(long jobID)
        {
            Ensure(ref this.objJobFactory);
            LocalizationJobTableAdapter adapter = objJobFactory.JobTableAdapter;
            LocalizationJobDataSet.LocalizationJobDataTable dtJob = null;

            dtJob = adapter.GetDataByID(jobID);
            // A missing id gives an empty table, and this method turns that into null rather than
            // throwing.
            if ((dtJob != null) && (dtJob.Count > 0))
            {
                return dtJob[0];
            }
            return null;
        }

        public LocalizationJobDataSet.LocalizationJobFileRow GetFileByID(long fileID)
        {
            Ensure(ref this.objJobFactory);
            LocalizationJobFileTableAdapter adapter = objJobFactory.JobFileTableAdapter;
            LocalizationJobDataSet.LocalizationJobFileDataTable dtJob = null;

            dtJob = adapter.GetDataByID(fileID);
            if ((dtJob != null) && (dtJob.Count > 0))
            {
                return dtJob[0];
            }

            return null;
        }

        public LocalizationJobDataSet.LocalizationJobFileDataTable GetFilesByJob(long jobID)
        {
            Ensure(ref this.objJobFactory);
            return objJobFactory.JobFileTableAdapter.GetDataByJobID(jobID);
        }

        public LocalizationJobDataSet.LocalizationJobFileDataTable GetFilesInFile(long fileID)
        {
            Ensure(ref this.objJobFactory);
            return objJobFactory.JobFileTableAdapter.GetDataByInFileID(fileID);
        }

        public LocalizationJobDataSet.LocalizationSkeletonDataTable GetContentItemsByJob(long jobID)
        {
            Ensure(ref this.objJobFactory);
            return objJobFactory.SkeletonTableAdapter.GetDataByJobID(jobID);
        }

        public LocalizationJobDataSet.LocalizationTargetDataTable GetInterchangeFilesInFile(long fileID)
        {
            Ensure(ref this.objJobFactory);
            return objJobFactory.TargetTableAdapter.GetDataByInFileID(fileID);
        }

        public LocalizationJobDataSet.LocalizationTargetDataTable GetInterchangeFilesByContentItem(long itemID)
        {
            Ensure(ref objJobFactory);
            return objJobFactory.TargetTableAdapter.GetDataBySklID(itemID);
        }

        public LocalizationJobDataSet.LocalizationTargetRow GetInterchangeFileByID(long id)
        {
            Ensure(ref objJobFactory);
            LocalizationTargetTableAdapter adapter = objJobFactory.TargetTableAdapter;
            LocalizationJobDataSet.LocalizationTargetDataTable dtJob = null;

            dtJob = adapter.GetDataByID( id );
            if ((dtJob != null) && (dtJob.Count > 0))
            {
                return dtJob[0];
            }
            return null;
        }
        #endregion

        #region - LanguageData API

        /// <summary>
        /// Overwrites the Flag paths in the LanguageData to have fully-qualified paths.
        /// </summary>
        public void ResolveUrls(LanguageData[] data)
        {
            if (data != null)
            {
                foreach (LanguageData d in data)
                {
                    this.ResolveUrls(d);
                }
            }
        }

        /// <summary>
        /// Overwrites the Flag paths in the LanguageData to have fully-qualified paths.
        /// </summary>
        public void ResolveUrls(LanguageData data)
        {
            if (data != null)
            {
                data.FlagFile = this.GetFlagUrl(data);
            }
        }

        /// <summary>
        /// Gets the Flag url of the LanguageData object
        /// </summary>
        /// <param name="data">ekLanguageData object for which to have their flag id</param>
        /// <returns>url of the Flag or string.Empty</returns>
        public string GetFlagUrl(LanguageData data)
        {
            if (data == null)
            {
                return string.Empty;
            }
            return this.GetFlagUrl(data.Id, data.FlagFile);
        }

        /// <summary>
        /// Gets the Flag url of the languagerow object
        /// </summary>
        /// <param name="data">LanguageRow object for which to have their flag id</param>
        /// <returns>url of the Flag or string.Empty</returns>
        public string GetFlagUrl(LanguageDataSet.LanguageRow data)
        {
            if (data == null)
            {
                return string.Empty;
            }
            return this.GetFlagUrl(data.LanguageID, data.FlagFile);
        }

        private string GetFlagUrl(int languageID, string flagFile)
        {
            string retVal = string.Empty;

            try
            {
                // Lazy-initialize the flag image path.
                if (methodGetFlagUrlCacheFlagBasePath == string.Empty)
                {
                    methodGetFlagUrlCacheFlagBasePath = EkFunctions.QualifyURL(this.requestInfo.AppImgPath, "flags");
                }

                // A flag file name on the record is used as it is under the flags folder; with no
                // name, the language table is asked instead, with flag0000.gif as the default.
                if (flagFile != string.Empty)
                {
                    retVal = EkFunctions.QualifyURL(methodGetFlagUrlCacheFlagBasePath, flagFile);
                }
                else
                {
                    retVal = this.GetFlagUrlByLanguageID(languageID, "flag0000.gif");
                }
            }
            catch (Exception ex)
            {
                // Failures are passed to EkException.ThrowException, so this method's return after
                // the catch only matters if that call returns.
                EkException.ThrowException(ex);
            }
            return retVal;
        }

        public string GetFlagUrlByLanguageID(int languageID, string defaultImageUrl)
        {
            return LocDal.GetFlagUrlByLanguageID(languageID, defaultImageUrl);
        }

        public string GetFlagUrlByLanguageID(int languageID)
        {
            return this.GetFlagUrlByLanguageID(languageID, "flag0000.gif");
        }

        public string GetLocalizationUrl()
        {
            LocalizationCommon loc = new LocalizationCommon(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.GetLocalizationUrl();
        }

        public string GetLocalizationImportUrl()
        {
            LocalizationCommon loc = new LocalizationCommon(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.GetLocalizationImportUrl();
        }

        public LanguageData[] DisplayAddViewLanguage(long id)
        {
            try
            {
                LanguageDataSet.LangUseTableDataTable languages = null;
                DataIO.EkLanguageRW ekLangData = new Jallavik.Cms.DataIO.EkLanguageRW(requestInfo);
                languages = ekLangData.GetLanguagesForContent(id, "language_name");
                // Null or empty results both give null rather than an empty array, so callers must
                // check for null.
                if ((languages != null) && (languages.Count > 0))
                {
                    return languages.ConvertToLanguageData();
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return null;
        }

        public LanguageData[] DisplayAddViewLanguageForMenus()
        {
            try
            {
                LanguageDataSet.LangUseTableDataTable languages = null; 
                DataIO.EkLanguageRW ekLangData = new Jallavik.Cms.DataIO.EkLanguageRW(requestInfo);
                languages = ekLangData.GetLanguagesForMenus("language_name");
                if ((languages != null) && (languages.Count > 0))
                {
                    return languages.ConvertToLanguageData();
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return null;
        }
        public LanguageData[] DisplayAddViewLanguageForAllContent()
        {
            try
            {
                LanguageDataSet.LangUseTableDataTable languages = null; 
                DataIO.EkLanguageRW ekLangData = new Jallavik.Cms.DataIO.EkLanguageRW(requestInfo);
                languages = ekLangData.GetLanguagesForAllContent("language_name");
                if ((languages != null) && (languages.Count > 0))
                {
                    return languages.ConvertToLanguageData(); ;
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return null;
        }

        #endregion

        #region - Helpers

        private void Ensure(ref LocalizationJobFactory memberObject)
        {
            // A cached factory skips the license check, so the feature is checked only on the
            // first job call made on each manager.
            if (null == memberObject)
            {
                // Added for Feature lock
                if (!Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(this.requestInfo, Jallavik.Cms.DataIO.LicenseManager.Feature.Translation))
                {
                    // The factory is left null when the license check fails, so the next call
                    // checks the license again and throws again.
                    memberObject = null;
                    throw new Exception( new EkMessageHelper(requestInfo).GetMessage("feature is locked") + " - " + Jallavik.Cms.DataIO.LicenseManager.Feature.Translation);                                        
                }
                memberObject = new LocalizationJobFactory(requestInfo);
            }
        }

        #endregion

        #region - Export Content

        /// <summary>
        /// Gets the "localizable" content found in the taxonomy node and all the child nodes of the provided Job object.
        /// </summary>
        /// <param name="job">LocalizationExportJob object that contains all the properties necessary for creating a list.</param>
        /// <returns>List<LocalizableItem> object that contains all the taxonomy items.</returns>
        public List<LocalizableItem> GetLocaleTaxonomyContents(LocalizationExportJob job)
        {
            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.GetList(job);
        }

        /// <summary>
        /// Returns a list of taggable contents (LocalizableItem) given a folder ID.
        /// </summary>
        /// <param name="folderID">long value of the folder ID.</param>
        /// <param name="includeSubfolders">bool for including the subfolders of the folder</param>
        /// <param name="languageId">int value of the language id (needed for TRAS filtering).</param>
        /// <param name="contentType">Jallavik.Cms.Common.EkEnumeration.FolderType</param>
        /// <returns>List<LocalizableItem> object that contains all the taggable contents of a folder</returns>
        public List<LocalizableItem> GetFolderContents(long folderID, bool includeSubfolders, int languageId, int contentType)
        {
            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.GetFolderContents( folderID, includeSubfolders, languageId, null, contentType);
        }

        /// <summary>
        /// Gets a list of content items in a taxonomy that have not been localized
        /// </summary>
        /// <param name="job">LocalizationExportJob object that contains all the properties necessary for creating a list.</param>
        /// <param name="criteria">Criteria<LocalizationExportJob> object that contains all the sorting field properties for the LocalizableItem object and paging parameters</param>
        /// <returns>List<LocalizableItem> object that contains all the taggable contents of a folder identified by Not Ready state type</returns>
        public List<ILocalizable> GetNotReadyList(LocalizationExportJob job, Criteria<LocalizationExportJob> criteria)
        {
            List<LocalizableItem> fullList = this.GetLocaleTaxonomyContents(job);
            return this.GetListByState(fullList, job.SourceLanguageId, criteria.PagingInfo.RecordsPerPage, LocalizationState.NotReady);
        }

        /// <summary>
        /// Gets a list of content items in a folder that have not been localized
        /// </summary>
        /// <param name="folderID">int</param>
        /// <param name="languageId">int</param>
        /// <param name="includeSubfolders">int</param>
        /// <param name="contentType">int</param>
        /// <param name="criteria">Criteria<FolderData> object that contains all the sorting field properties for the LocalizableItem object and paging parameters</param>
        /// <returns>List<LocalizableItem> object that contains all the taggable contents of a folder identified by Not Ready state type</returns>
        public List<ILocalizable> GetNotReadyList(long folderID, bool includeSubfolders, int languageId, int contentType, Criteria<FolderData> criteria)
        {
            List<LocalizableItem> fullList = this.GetFolderContents(folderID, includeSubfolders, languageId, contentType);
            return this.GetListByState(fullList, languageId, criteria.PagingInfo.RecordsPerPage, LocalizationState.NotReady);
        }

        /// <summary>
        /// Gets a list of content items in a taxonomy that are to be marked as DO_NOT_TRANSLATE
        /// </summary>
        /// <param name="job">LocalizationExportJob object that contains all the properties necessary for creating a list.</param>
        /// <param name="criteria">Criteria<LocalizationExportJob> object that contains all the sorting field properties for the LocalizableItem object and paging parameters</param>
        /// <returns>List<LocalizableItem> object that contains all the taggable contents of a folder identified by DO_NOT_TRANSLATE state type</returns>
        public List<ILocalizable> GetDoNotTranslateList(LocalizationExportJob job, Criteria<LocalizationExportJob> criteria)
        {
            List<LocalizableItem> fullList = this.GetLocaleTaxonomyContents(job);
            return this.GetListByState(fullList, job.SourceLanguageId, criteria.PagingInfo.RecordsPerPage, LocalizationState.DoNotLocalize);
        }

        /// <summary>
        /// Gets a list of content items in a folder that are to be marked as DO_NOT_TRANSLATE
        /// </summary>
        /// <param name="folderID">int</param>
        /// <param name="languageId">int</param>
        /// <param name="includeSubfolders">int</param>
        /// <param name="contentType">int</param>
        /// <param name="criteria">Criteria<FolderData> object that contains all the sorting field properties for the LocalizableItem object and paging parameters</param>
        /// <returns>List<LocalizableItem> object that contains all the taggable contents of a folder identified by DO_NOT_TRANSLATE state type</returns>
        public List<ILocalizable> GetDoNotTranslateList(long folderID, bool includeSubfolders, int languageId, int contentType, Criteria<FolderData> criteria)
        {
            List<LocalizableItem> fullList = this.GetFolderContents(folderID, includeSubfolders, languageId, contentType);
            return this.GetListByState(fullList, languageId, criteria.PagingInfo.RecordsPerPage, LocalizationState.DoNotLocalize);
        }

        /// <summary>
        /// Returns list of content IDs that are, or are to be, marked as DO_NOT_TRANSLATE
        /// </summary>
        /// <param name="language">locale id to filter by</param>
        public List<long> GetDoNotTranslateList(int language) 
        {
            LocalizationObject obj = new LocalizationObject(this.RequestInformation);
            return obj.GetDoNotTranslateList(language);
        }

        private List<ILocalizable> GetListByState(List<LocalizableItem> fullList, int languageId, int maxListCount, LocalizationState state)
        {
            List<ILocalizable> localizableList = new List<ILocalizable>();
            // Builds one localizable object per item and stops as soon as the page is full, so
            // items after that are never checked for state. For example, with a page size of 10
            // and 10 matches among the first 40 items, the rest of the list is skipped.
            foreach (LocalizableItem targetItem in fullList)
            {
                ILocalizable localizable = LocalizableFactory.Create(this.requestInfo, targetItem, languageId);
                if (state== localizable.LocalizationState)
                {
                    localizableList.Add(localizable);
                    // The check comes after Add, so a page size of zero or less still returns one
                    // match.
                    if (localizableList.Count >= maxListCount) { return localizableList; }
                }
            }
            return localizableList;
        }

        #endregion

        #region - Export

        public bool IsMachineTranslationSupported
        {
            get 
            {
                LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
                System.Collections.Generic.List<MachineTranslationStrategy> list = loc.MachineTranslatorStrategyList;
                return null != list && list.Count > 0;
            }
        }

        public bool IsPseudoLocalizationSupported
        {
            get
            {
                LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
                System.Collections.Generic.List<PseudoLocalizationStrategy> list = loc.PseudoLocalizationStrategyList;
                return null != list && list.Count > 0;
            }
        }

        /// <summary>
        /// Starts the Export for Translation
        /// </summary>
        /// <param name="job">job data as LocalizationExportJob</param>
        /// <returns>JobID</returns>
        public long StartExportForTranslation(LocalizationExportJob job)
        {
            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.StartExportForTranslation(job);
        }

        /// <summary>
        /// Export content for localization  given a folder ID
        /// </summary>
        /// <param name="folderID">long value of the folder ID.</param>
        /// <param name="includeSubfolders">bool to include subfolders</param>
        /// <param name="contentType">Jallavik.Cms.Common.EkEnumeration.FolderType</param>
        /// <param name="listOfLanguageIDs">Comma separated list of Language ID</param>
        /// <returns>JobID</returns>
        public long StartExportFolderForTranslation(long folderID, int contentType, bool includeSubfolders, string listOfLanguageIDs)
        {
            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.StartExportFolderForTranslation(folderID, contentType, includeSubfolders, listOfLanguageIDs);
        }

        /// <summary>
        /// Export Content for the given list
        /// </summary>
        /// <param name="listOfContentIDs">comma separated list of content IDs</param>
        /// <param name="listOfLanguageIDs">comma separated list of language IDs</param>
        /// <returns>JobID</returns>
        public long StartExportContentForTranslation(string listOfContentIDs, string listOfLanguageIDs)
        {
            // A null or empty id list returns 0 instead of starting a job, so 0 means no job was
            // created.
            if (null == listOfContentIDs || listOfContentIDs.Length == 0)
                return 0;

            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.StartExportContentForTranslation(listOfContentIDs, listOfLanguageIDs); 
        }

        public long StartExportProductForTranslation(string listOfProductIDs, string listOfLanguageIDs)
        {
            if (null == listOfProductIDs || listOfProductIDs.Length == 0)
                return 0;

            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.StartExportProductForTranslation(listOfProductIDs, listOfLanguageIDs);
        }

        /// <summary>
        /// Exports all menus and menu items for the given language
        /// </summary>
        /// <param name="listOfLanguageIDs"></param>
        /// <returns>JobID</returns>
        public long StartExportMenusForTranslation(string listOfLanguageIDs)
        {
            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.StartExportMenusForTranslation(listOfLanguageIDs);
        }

        /// <summary>
        /// Exports taxonomies for the given languages
        /// </summary>
        /// <param name="listOfLanguageIDs"></param>
        /// <returns>JobID</returns>
        public long StartExportTaxonomyForTranslation(string listOfLanguageIDs)
        {
            LocalizationExport loc = new LocalizationExport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.StartExportTaxonomyForTranslation(listOfLanguageIDs);
        }


        #endregion

        #region - Import

        public string GetTranslationUploadDirectory()
        {
            LocalizationImport existingJob = new LocalizationImport(requestInfo, System.Web.HttpContext.Current.Server);
            return System.Web.HttpContext.Current.Server.MapPath(existingJob.GetLocalizationUrl());
        }

        public long StartImportTranslation()
        {
            LocalizationImport loc = new LocalizationImport(requestInfo, System.Web.HttpContext.Current.Server);
            return loc.StartImportTranslation();
        }

        public void CancelJob(long jobID)
        {
            LocalizationJobDataSet.LocalizationJobDataTable dt = null;
            LocalizationJobDataSet.LocalizationJobRow objJob = null;

            // Only the current user's jobs are searched, so another user's job id is ignored
            // without error.
            dt = GetJobs();

            if ((dt != null) && (dt.Count > 0))
            {
                objJob = dt.FindByJobID(jobID);
                // An id that is not found gives a null row, and CancelJobAndSubJobs treats null as
                // nothing to do.
                this.CancelJobAndSubJobs(objJob);
            }

        }

        private void CancelJobAndSubJobs(LocalizationJobDataSet.LocalizationJobRow objJob)
        {
            LocalizationJobDataSet.LocalizationJobDataTable dtSub = null;
            int retryCount = 0;
            bool isDone = false;
            
            if (null != objJob)
            {
                retryCount = 1;
                isDone = false;

                // At most two attempts are made. The single & evaluates both sides, which is
                // harmless here because both are plain comparisons.
                while ((isDone == false) & (retryCount <= 2))
                {
                    try
                    {
                        objJob.CancelJob();
                        // The update can throw a concurrency error when the row changed after it
                        // was read; that error leads to a reload and a retry.
                        objJobFactory.Update(objJob);

                        // Child jobs are cancelled only after the parent update succeeds, working
                        // down the tree depth first.
                        dtSub = GetJobs(objJob.JobID);
                        if ((null != dtSub) && (dtSub.Count > 0))
                        {
                            foreach (LocalizationJobDataSet.LocalizationJobRow row in dtSub.Rows)
                            {
                                CancelJobAndSubJobs(row);
                            }
                        }
                        isDone = true;
                    }
                    catch (System.Data.DBConcurrencyException)
                    {
                        // Reloads the row through its parent's job list. If it is no longer there,
                        // objJob becomes null and the next attempt fails with an exception that is
                        // not caught here.
                        dtSub = this.GetJobs(objJob.ParentJobID);
                        objJob = dtSub.FindByJobID(objJob.JobID);
                        retryCount += 1;
                    }

                }

            }
        }

        public void DeleteJob(long jobID)
        {
            LocalizationJobDataSet.LocalizationJobDataTable dt = GetJobs();

            if ((dt != null) && (dt.Count > 0))
            {
                LocalizationJobDataSet.LocalizationJobRow objJob = dt.FindByJobID(jobID);
                if (null != objJob)
                {
                    this.DeleteJobFromSystem(objJob);
                }
            }

        }

        public void DeleteJobAndOlder(long jobID)
        {
            LocalizationJobDataSet.LocalizationJobDataTable dt = GetJobs();

            if ((dt != null) && (dt.Count > 0))
            {
                foreach (LocalizationJobDataSet.LocalizationJobRow objJob in dt.Rows)
                {
                    // Goes by id ordering: every job of this user whose id is at or below the
                    // given one is removed, including the given job itself.
                    if (objJob.JobID <= jobID)
                    {
                        this.DeleteJobFromSystem(objJob);
                    }
                }
            }
        }

        private void DeleteJobFromSystem(LocalizationJobDataSet.LocalizationJobRow objJob)
        {
            if (null != objJob)
            {
                try
                {
                    //remove directory and subdirectories
                    string physicalDirectory = string.Empty;
                    // Job type 1 files live under the import folder and all other types under the
                    // export folder, so the type picks which folder gets deleted.
                    if (1 == objJob.JobType)
                    {
                        physicalDirectory = GetLocalizationImportUrl();
                    }
                    else
                    {
                        physicalDirectory = GetLocalizationUrl();
                    }
                    physicalDirectory = System.Web.HttpContext.Current.Server.MapPath(Jallavik.Cms.Common.EkFunctions.QualifyURL(physicalDirectory, objJob.Directory));
                    try
                    {
                        System.IO.DirectoryInfo objDir = new System.IO.DirectoryInfo(physicalDirectory);
                        // Deletes recursively. Any failure, including a folder that is already
                        // gone, is ignored so the database records are still removed.
                        objDir.Delete(true);
                    }
                    catch (Exception)
                    {
                    }

                    //remove db records cascade
                    long jobID = objJob.JobID;
                    using (SqlConnection conn = new SqlConnection(requestInfo.ConnectionString))
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Id", jobID);
                        // The stored procedure removes the job's database records; its name says
                        // it cascades, but the dependent rows are handled inside the procedure.
                        cmd.CommandText = "l10n_LocalizationJobTable_Delete";
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception)
                {
                }
            }

        }

        #endregion

        #region - Reporting

        /// <summary>
        ///  Returns reporting data for all content tagged for all languages
        /// </summary>
        /// <param name="criteria">Reporting criteria in . like site last activity, time interval etc</param>
        /// <returns>list of reporting data</returns>
        public System.Collections.Generic.List<ReportingData> GetReport(ReportingCriteria criteria)
        {
            return this.ReportingDal.GetReport(criteria);
         }
        #endregion

        /// <summary>
        /// Property - RequestInformation is a repository for information that is kept across multiple DB access calls.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get { return requestInfo; }
            set { requestInfo = value; }
        }

    }
}

/*
 * Exports CMS content, products, folders, menus and taxonomy as XLIFF files for translation, then
 * packs the files into zip archives, one set per target language, and records progress in
 * localization job rows. Each public Start method creates a pending job row on the request thread
 * and captures the HttpContext in a thread-parameter object. It then runs the export on a
 * background thread and returns the job id at once. Every export path ends in
 * ExportForTranslation, which expands the requested items, turns each one into a skeleton,
 * transforms that skeleton into one XLIFF per target locale, and calls ZipSameLanguagesTogether to
 * build the archives. Plug-in strategies are called before and after each stage through the On...
 * methods, and they may cancel, rename or rewrite output. Machine-translated or pseudo-localized
 * targets are imported straight back through LocalizationImport.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using System.Xml.XPath;
using Jallavik.Cms;
using Jallavik.Cms.BusinessObjects.Organization;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Xslt;
using ICSharpCode.SharpZipLib.Checksum;
using ICSharpCode.SharpZipLib.Zip;
using ContentData = Jallavik.Cms.ContentData;
using FolderData = Jallavik.Cms.FolderData;
using LocalizationJobFactory = Jallavik.Cms.LocalizationJobFactory;
using File = System.IO.File;
using FileInfo = System.IO.FileInfo;
using HttpContext = System.Web.HttpContext;
using HttpServerUtility = System.Web.HttpServerUtility;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// Runs translation exports on top of LocalizationCommon. The job row, jobFactory, xsltArgs,
    /// xliffPath, jobTimestamp and the other shared members used here are not declared in this
    /// class. The instance field job is set by a Start method and read by the background worker, so
    /// the Start call and the threaded export must run on the same instance.
    /// </summary>
    internal class LocalizationExport : LocalizationCommon
    {
        #region Constants/Enums...
        /// <summary>
        /// zip file naming format
        /// 0 -> Timestamp
        /// 1 -> Target language locale
        /// </summary>
        protected const string ZipFileNameFormat = "xlf{0}_{{0:0000}}_{1}.zip";
        /// <summary>
        /// Name format for the zips built from the auxiliary files directory;
        /// ZipSameLanguagesTogether appends ".zip". The counter is padded to four digits, so the
        /// first archive is "externalfiles0001.zip". When "*" is passed as the argument, the
        /// numeric format is ignored for a string, which yields the search pattern
        /// "externalfiles*.zip".
        /// </summary>
        protected const string AuxCompressedFileNameFormatWoExt = "externalfiles{0:0000}";

        /// <summary>
        /// XSLT file name formats; {0} is filled with the XLIFF version through GetXsltFilePath, so
        /// each XLIFF version gets its own stylesheet.
        /// </summary>
        private const string MatchTranslationXsltFormat = "matchTrans{0}.xslt";
        private const string ProcessLocalizedSourceXsltFormat = "processLocalizedSource{0}.xslt";
        #endregion

        #region Members
        /// <summary>
        /// Physical folder of earlier import jobs. It is mapped from the import URL the first time
        /// MatchPreviousTranslation needs it, and earlier translated file paths are resolved
        /// against it.
        /// </summary>
        private string mergedPath; // used to resolve translated xliff files
        /// <summary>
        /// Prefilter stylesheet path and argument list, built on the first non-empty skeleton and
        /// reused afterwards. The single PrefilterSklExtObj counter therefore lasts as long as this
        /// instance.
        /// </summary>
        private string prefilterXsltFilePath;
        private ArgumentList prefilterXsltArgs;
        /// <summary>
        /// Skeleton serializer, created on first use in CreateXliff with the XLIFF output folder
        /// and its auxiliary files subfolder.
        /// </summary>
        private XliffSkeleton xliffSkeleton;
        #endregion

        #region Properties

        /// <summary>
        /// Machine translation plug-ins registered under "MachineTranslation". They are loaded on
        /// first access and cached in the backing field below.
        /// </summary>
        internal List<MachineTranslationStrategy> MachineTranslatorStrategyList
        {
            get
            {
                if (machineTranslatorStrategyList == null)
                {
                    machineTranslatorStrategyList = ObjectFactory.GetStrategyList<MachineTranslationStrategy>("MachineTranslation");
                }
                return machineTranslatorStrategyList;
            }
        }

        private List<MachineTranslationStrategy> machineTranslatorStrategyList;

        /// <summary>
        /// Pseudo-localization plug-ins registered under "PseudoLocalization". They are loaded on
        /// first access and cached in the backing field below.
        /// </summary>
        internal List<PseudoLocalizationStrategy> PseudoLocalizationStrategyList
        {
            get
            {
                if (pseudoLocalizationStrategyList == null)
                {
                    pseudoLocalizationStrategyList = ObjectFactory.GetStrategyList<PseudoLocalizationStrategy>("PseudoLocalization");
                }
                return pseudoLocalizationStrategyList;
            }
        }

        private List<PseudoLocalizationStrategy> pseudoLocalizationStrategyList;

        #endregion

        #region Export product for translation async functions...

        /// <summary>
        /// Hands the base class the copy that MemberwiseClone returns, not the caller's request
        /// object. Construction fails with an exception when the language management feature is not
        /// licensed.
        /// </summary>
        public LocalizationExport(EkRequestInformation reqInfo, HttpServerUtility currentServer)
            : base(reqInfo.MemberwiseClone() as EkRequestInformation, currentServer) 
        { 
            // The license check runs against the cloned RequestInformation. The exception text is
            // the localized "feature is locked" message followed by the feature name.
            if (!LicenseManager.IsFeatureEnable(RequestInformation, Feature.LanguageManagement))
            {
                string msg = new EkMessageHelper(RequestInformation).GetMessage("feature is locked") + " - " + Feature.LanguageManagement;
                throw new Exception(msg);
            }
        }

        /// <summary>
        /// Queues an export of catalog entries. listOfProductIDs is a comma-separated id list that
        /// is only split later, on the worker thread. The return value is the new job id, or 0 when
        /// no job row exists.
        /// </summary>
        public long StartExportProductForTranslation(string listOfProductIDs, string listOfLanguageIDs)
        {
            Ensure(ref jobFactory);

            // get job title
            string strName = string.Empty;
            int contType = (int)EkEnumeration.CMSContentType.Catalog;
            // A job title is looked up only for a single id. The lookup reads the entry under the
            // current content language. When parsing fails or no entry is found, the title stays
            // empty.
            if (!listOfProductIDs.Contains(","))
            {
                long id = 0;
                if (long.TryParse(listOfProductIDs, out id))
                {
                    UsingPreviewLanguage(RequestInformation, RequestInformation.ContentLanguage, () =>
                    {
                        EntryData data = catalogManagerRef.GetItem(id);
                        if (data != null)
                        {
                            strName = data.Title;
                            contType = (int)EkEnumeration.CMSContentType.Catalog;
                        }
                    });
                }
            }
            // Assigns the instance job field before the thread starts, because the worker reads
            // job.JobTitle and updates the same row.
            job = jobFactory.CreateJobEntry(LocalizationJobDataSet.LocalizationJobRow.Types.ExportFromXml, strName, LocalizationJobDataSet.LocalizationJobRow.States.Pending);

            // set up thread data
            ExportProductThreadParameters exportData = new ExportProductThreadParameters();
            exportData.ListOfProductIDs = listOfProductIDs;
            exportData.ListOfLanguageIDs = listOfLanguageIDs;
            exportData.SourceLanguageId = RequestInformation.ContentLanguage;

            // start job
            Thread processThread = new Thread(new ParameterizedThreadStart(ExportProductForTranslationThreaded));
            // The parameter object was constructed on this request thread. Its base constructor
            // has already captured HttpContext.Current for the worker to restore.
            processThread.Start(exportData);

            // return job id
            if (job != null)
            {
                return job.JobID;
            }
            return 0;
        }

        /// <summary>
        /// Entry point of the product export thread. It restores the request context and runs the
        /// export. Any exception stops here, so none escapes the thread.
        /// </summary>
        private void ExportProductForTranslationThreaded(object state)
        {
            try
            {
                ExportProductThreadParameters exportData = (state as ExportProductThreadParameters);
                // HttpContext.Current is per thread. A new thread starts without one, so the
                // captured context is restored for code that reads it.
                HttpContext.Current = exportData.HttpContext;
                ExportProductForTranslation(exportData);
            }
            catch (Exception ex)
            {
                try
                {
                    // Writing to the event log can fail too; that failure is swallowed so the
                    // thread ends quietly.
                    EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error);
                }
                catch { } // ignore exception
            }
        }

        /// <summary>
        /// Values handed to the product export thread. The inherited HttpContext is captured when
        /// the object is built.
        /// </summary>
        private class ExportProductThreadParameters : ExportThreadParameters
        {
            public string ListOfProductIDs;
            public string ListOfLanguageIDs;
            public int SourceLanguageId;
        }

        /// <summary>
        /// Turns the comma-separated ids into Product items and language id ints, then delegates to
        /// ExportForTranslation. A non-numeric element, such as the empty one after a trailing
        /// comma in "1,2,", makes Convert throw, and the exception ends up logged by the thread
        /// wrapper.
        /// </summary>
        private void ExportProductForTranslation(ExportProductThreadParameters p)
        {
            // extract xliff
            List<int> listOfLanguageIDs = p.ListOfLanguageIDs.Split(',').ToList().ConvertAll<int>(id => Convert.ToInt32(id));
            List<string> productIDs = p.ListOfProductIDs.Split(',').ToList();
            List<LocalizableItem> itemList = new List<LocalizableItem>(productIDs.Count);
            LocalizableCmsObjectType objType = LocalizableCmsObjectType.Product;
            productIDs.ForEach(id => itemList.Add(new LocalizableItem(objType, Convert.ToInt64(id), null)));
            var exportJob = new LocalizationExportJob(job.JobTitle)
            {
                SourceLanguageId = p.SourceLanguageId,
                TargetLanguageIds = listOfLanguageIDs,
                Items = itemList,
                XliffVersion = RequestInformation.XliffVersion,
            };

            ExportForTranslation(exportJob);
        }
        #endregion

        #region Export content for translation async functions...

        /// <summary>
        /// Queues an export of content items. It works like the product variant, but also records a
        /// content type that decides between Content and Asset items.
        /// </summary>
        public long StartExportContentForTranslation(string listOfContentIDs, string listOfLanguageIDs)
        {
            Ensure(ref jobFactory);

            // get job title
            string strName = string.Empty;
            int contType = (int)EkEnumeration.CMSContentType.Content;
            // The content type is read only when a single id is given. For a comma list, contType
            // stays the generic Content value, so the worker exports every id as Content.
            if (!listOfContentIDs.Contains(","))
            {
                long id = 0;
                if (long.TryParse(listOfContentIDs, out id))
                {
                    UsingPreviewLanguage(RequestInformation, RequestInformation.ContentLanguage, () =>
                    {
                        ContentData data = contentRef.GetItem(id, false);
                        if (data != null)
                        {
                            strName = data.Title;
                            contType = data.ContType;
                        }
                    });
                }                
            }
            // Sets the job field before the worker starts, for the same reason as in the product
            // export.
            job = jobFactory.CreateJobEntry(LocalizationJobDataSet.LocalizationJobRow.Types.ExportFromXml, strName, LocalizationJobDataSet.LocalizationJobRow.States.Pending);

            // set up thread data
            ExportContentThreadParameters exportData = new ExportContentThreadParameters();
            exportData.ListOfContentIDs = listOfContentIDs;
            exportData.ListOfLanguageIDs = listOfLanguageIDs;
            exportData.SourceLanguageId = RequestInformation.ContentLanguage;
            exportData.ContentType = contType;

            // start job
            Thread processThread = new Thread(new ParameterizedThreadStart(ExportContentForTranslationThreaded));
            processThread.Start(exportData);

            // return job id
            if (job != null)
            {
                return job.JobID;
            }
            return 0;
        }

        /// <summary>
        /// Entry point of the content export thread; it restores the captured context and logs any
        /// failure to the event log.
        /// </summary>
        private void ExportContentForTranslationThreaded(object state)
        {
            try
            {
                ExportContentThreadParameters exportData = (state as ExportContentThreadParameters);
                HttpContext.Current = exportData.HttpContext;
                ExportContentForTranslation(exportData);
            }
            catch (Exception ex)
            {
                try
                {
                    EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error);
                }
                catch { } // ignore exception
            }
        }

        /// <summary>
        /// Values handed to the content export thread. ContentType comes from the single-item
        /// lookup or the Content default.
        /// </summary>
        private class ExportContentThreadParameters : ExportThreadParameters
        {
            public string ListOfContentIDs;
            public string ListOfLanguageIDs;
            public int SourceLanguageId;
            public int ContentType;
        }

        /// <summary>
        /// Builds Content or Asset items from the id list and runs the common export. Every id in
        /// the list gets the same object type.
        /// </summary>
        private void ExportContentForTranslation(ExportContentThreadParameters p)
        {
            // extract xliff
            List<int> listOfLanguageIDs = p.ListOfLanguageIDs.Split(',').ToList().ConvertAll<int>(id => Convert.ToInt32(id));
            List<string> contentIDs = p.ListOfContentIDs.Split(',').ToList();
            List<LocalizableItem> itemList = new List<LocalizableItem>(contentIDs.Count);
            LocalizableCmsObjectType objType = LocalizableCmsObjectType.Content;
            // Asset content types are exported as Asset items, so the asset localization code
            // handles them instead of the regular content code.
            if (EkConstants.IsAssetContentType(p.ContentType, false))
            {
                objType = LocalizableCmsObjectType.Asset;
            }
            contentIDs.ForEach(id => itemList.Add(new LocalizableItem(objType, Convert.ToInt64(id), null)));
            var exportJob = new LocalizationExportJob(job.JobTitle)
            {
                SourceLanguageId = p.SourceLanguageId,
                TargetLanguageIds = listOfLanguageIDs,
                Items = itemList,
                XliffVersion = RequestInformation.XliffVersion,
            };

            ExportForTranslation(exportJob);
        }
        #endregion

        #region Export event handlers...
        /// <summary>
        /// Lets each plug-in veto the whole export. All strategies share one args object, so any of
        /// them can set the cancel flag or an exception message. Exceptions a strategy throws are
        /// swallowed. After the loop, an ExceptionMessage wins over a cancellation and is rethrown
        /// as an Exception. Returns false only when cancelled.
        /// </summary>
        protected bool OnBeforeExport(long jobId, LocalizationExportJob exportJob, string xliffPath, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            var args = new LocalizationStrategy.CancellableLocalizationEventArgs(jobId, RequestInformation);

            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    strategy.OnBeforeExport(exportJob, xliffPath, args);
                }
                catch { }
            }

            if (!string.IsNullOrEmpty(args.ExceptionMessage))
            {
                throw new Exception(args.ExceptionMessage);
            }
            else if (args.IsCancelled)
            {
                cancellationMessage = args.CancellationMessage;
                Log.WriteInfo("OnCreateSkeleton cancelled: " + args.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Gives plug-ins the expanded item list. They may edit it in place, and
        /// ExportForTranslation uses the list as they leave it. Each strategy gets its own args
        /// object, and its exceptions are ignored.
        /// </summary>
        protected void OnGetExportList(long jobId, LocalizationExportJob exportJob, List<LocalizableItem> itemList)
        {
            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    LocalizationStrategy.LocalizationEventArgs args = new LocalizationStrategy.LocalizationEventArgs(jobId, RequestInformation);
                    strategy.OnGetExportList(exportJob, itemList, args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Per-item veto, with the same shared args object and the same precedence as
        /// OnBeforeExport: an exception message is thrown, and a cancellation returns false and
        /// fills cancellationMessage.
        /// </summary>
        protected bool OnBeforeExportItem(long jobId, LocalizableItem item, LocalizationState locState, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            var args = new LocalizationStrategy.CancellableLocalizationEventArgs(jobId, RequestInformation);

            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    strategy.OnBeforeExportItem(item, locState, args);
                }
                catch { }
            }

            if (!string.IsNullOrEmpty(args.ExceptionMessage))
            {
                throw new Exception(args.ExceptionMessage);
            }
            else if (args.IsCancelled)
            {
                cancellationMessage = args.CancellationMessage;
                Log.WriteInfo("OnCreateSkeleton cancelled: " + args.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Lets plug-ins rewrite the skeleton URL and text. Both are passed by ref, so each
        /// strategy sees the previous strategy's changes, and the caller keeps the final values.
        /// </summary>
        protected void OnCreateSkeleton(long jobId, ref string fileName, ref string skeleton, LocalizableCmsObjectType objectType, long objectId)
        {
            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    LocalizationStrategy.LocalizationEventArgs args = new LocalizationStrategy.LocalizationEventArgs(jobId, objectType, objectId, RequestInformation);
                    strategy.OnCreateSkeleton(ref fileName, ref skeleton, args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Lets plug-ins rename or rewrite an XLIFF before it is written. The args include the
        /// skeleton, both locales and the path of any earlier translation the XLIFF was matched
        /// against.
        /// </summary>
        protected void OnCreateXliff(long jobId, ref string fileName, ref string xliff, string skeleton, string translatedXliffFilePath, ILocalizable localizableObject, LocaleData sourceLocale, LocaleData targetLocale)
        {
            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    LocalizationStrategy.CreateXliffEventArgs args = new LocalizationStrategy.CreateXliffEventArgs(
                            jobId,
                            skeleton,
                            localizableObject.LocalizableType,
                            localizableObject.Id,
                            sourceLocale,
                            targetLocale,
                            (int)localizableObject.SkeletonType,
                            translatedXliffFilePath,
                            RequestInformation);
                    strategy.OnCreateXliff(ref fileName, ref xliff, args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Notifies plug-ins after each item, whether it was exported, skipped or failed;
        /// ExportForTranslation calls this from a finally block.
        /// </summary>
        protected void OnAfterExportItem(long jobId, LocalizableItem item)
        {
            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    LocalizationStrategy.LocalizationEventArgs args = new LocalizationStrategy.LocalizationEventArgs(jobId, RequestInformation);
                    strategy.OnAfterExportItem(item, args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Lets plug-ins cancel or adjust compression. xliffFileNameFormat and maxZipFileSize are
        /// ref, so a strategy can change which files get grouped and how large each archive may
        /// grow. An exception message takes precedence over cancellation.
        /// </summary>
        protected bool OnBeforeCompressFiles(long jobId, int sourceLanguageId, List<LocaleData> targetLocales, string path, ref string xliffFileNameFormat, ref long maxZipFileSize, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            var args = new LocalizationStrategy.CancellableLocalizationEventArgs(jobId, RequestInformation);

            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    strategy.OnBeforeCompressFiles(sourceLanguageId, targetLocales, path, ref xliffFileNameFormat, ref maxZipFileSize,args); // Note: retain event handler parameter order till we switch to Visitor pattern
                }
                catch { }
            }

            if (!string.IsNullOrEmpty(args.ExceptionMessage))
            {
                throw new Exception(args.ExceptionMessage);
            }
            else if (args.IsCancelled)
            {
                cancellationMessage = args.CancellationMessage;
                Log.WriteInfo("OnBeforeCompressFiles cancelled: " + args.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Same veto for a single ZipFiles call. It has no job id (-1) and checks only IsCancelled.
        /// The ref parameters let strategies change the search patterns, the target folder, the
        /// name format and the size limit.
        /// </summary>
        protected bool OnBeforeZipFiles(string path, ref string[] fileNamePatterns, ref string zipFilePath, ref string zipFileNameFormat, ref long maxZipFileSize, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            var args = new CmsEventArgs(-1L, RequestInformation);

            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    strategy.OnBeforeZipFiles(path, ref fileNamePatterns, ref zipFilePath, ref zipFileNameFormat, ref maxZipFileSize, args);
                }
                catch { }
            }

            if (args.IsCancelled)
            {
                cancellationMessage = args.CancellationMessage;
                Log.WriteInfo("OnBeforeCompressFiles cancelled: " + args.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Reports what ZipFiles produced: the input files, the archive names, and a map from each
        /// archive name to the files it holds.
        /// </summary>
        protected void OnAfterZipFiles(List<string> fileNames, List<string> zipFileNames, Dictionary<string, List<string>> filesPerZip)
        {
            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    CmsEventArgs args = new CmsEventArgs(-1L, RequestInformation);
                    strategy.OnAfterZipFiles(fileNames, zipFileNames, filesPerZip, args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Called from the finally block of ZipSameLanguagesTogether, so plug-ins hear about
        /// compression even when it failed or was cancelled.
        /// </summary>
        protected void OnAfterCompressFiles(long jobId)
        {
            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    LocalizationStrategy.LocalizationEventArgs args = new LocalizationStrategy.LocalizationEventArgs(jobId, RequestInformation);
                    strategy.OnAfterCompressFiles(args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Called from the finally block of ExportForTranslation, after the job row has reached a
        /// final state.
        /// </summary>
        protected void OnAfterExport(long jobId)
        {
            // call event handlers
            foreach (var strategy in StrategyList)
            {
                try
                {
                    LocalizationStrategy.LocalizationEventArgs args = new LocalizationStrategy.LocalizationEventArgs(jobId, RequestInformation);
                    strategy.OnAfterExport(args);
                }
                catch { }
            }
        }
        #endregion

        #region Export folder for translation async functions...

        /// <summary>
        /// Queues an export of a folder's content. contentType filters what is collected, and
        /// includeSubfolders makes collection recursive. The folder name becomes the job title.
        /// </summary>
        public long StartExportFolderForTranslation(long folderID, int contentType, bool includeSubfolders, string listOfLanguageIDs)
        {
            Ensure(ref jobFactory);

            // get job title
            string strName = string.Empty;
            var folderManager = new FolderManager(RequestInformation);
            FolderData folderData = folderManager.GetItem(folderID, false);
            if (folderData != null)
            {
                strName = folderData.Name;

                // truncate the job name if necessary.
                int maxJobTitleLength = jobFactory.JobDataTable.JobTitleColumn.MaxLength;
                // Keeps the end of a long name. With a column limit of 50 and a 60-character name,
                // Substring starts at 60 - 50 + 3 = 13, leaving 47 characters, and "..." brings
                // the total back to 50.
                if (strName.Length > maxJobTitleLength)
                {
                    // ensure we don't chop off to long. We need to preserve the latest 
                    // characters.
                    strName = "..." + strName.Substring(strName.Length - maxJobTitleLength + 3);
                }
            }
            // Uses the ExportFromFolder job type; the content exports use ExportFromXml.
            job = jobFactory.CreateJobEntry(LocalizationJobDataSet.LocalizationJobRow.Types.ExportFromFolder, strName, LocalizationJobDataSet.LocalizationJobRow.States.Pending);

            // set up thread data
            ExportFolderThreadParameters exportData = new ExportFolderThreadParameters();
            exportData.FolderId = folderID;
            exportData.ContentType = contentType;
            exportData.IncludeSubfolders = includeSubfolders;
            exportData.ListOfLanguageIds = listOfLanguageIDs;
            exportData.SourceLanguageId = RequestInformation.ContentLanguage;

            // start job
            Thread processThread = new Thread(new ParameterizedThreadStart(ExportFolderForTranslationThreaded));
            processThread.Start(exportData);

            // return job id
            if (job != null)
            {
                return job.JobID;
            }
            return 0;
        }

        /// <summary>
        /// Entry point of the folder export thread. It restores the context and logs, but does not
        /// stop, when the captured request has no server variables.
        /// </summary>
        private void ExportFolderForTranslationThreaded(object state)
        {
            try
            {
                ExportFolderThreadParameters exportData = (state as ExportFolderThreadParameters);
                HttpContext.Current = exportData.HttpContext;
                // An empty ServerVariables collection is only logged as "Context is lost"; the
                // export still runs.
                if (0 == exportData.HttpContext.Request.ServerVariables.Count)
                {
                    EkException.LogException("Context is lost");
                }
                ExportFolderForTranslation(exportData);
            }
            catch (Exception ex)
            {
                try
                {
                    EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error);
                }
                catch { } // ignore exception
            }
        }

        /// <summary>
        /// Values handed to the folder export thread.
        /// </summary>
        private class ExportFolderThreadParameters : ExportThreadParameters
        {
            public long FolderId;
            public int ContentType;
            public bool IncludeSubfolders;
            public string ListOfLanguageIds;
            public int SourceLanguageId;
        }

        /// <summary>
        /// Collects the folder's items and exports them. With nothing to export, it records an
        /// information entry and completes the job instead of cancelling it. The completed flag
        /// lets the finally block cancel the job on any exit that did not finish.
        /// </summary>
        private void ExportFolderForTranslation(ExportFolderThreadParameters p)
        {
            bool completed = false;
            int sourceLanguageId = p.SourceLanguageId;
            try
            {
                // get list
                List<LocalizableItem> itemList = GetFolderContents(p.FolderId, p.IncludeSubfolders, sourceLanguageId, null, p.ContentType);
                if (itemList != null && itemList.Count > 0)
                {
                    List<int> listOfLanguageIds = p.ListOfLanguageIds.Split(',').ToList().ConvertAll<int>(id => Convert.ToInt32(id));
                    var exportJob = new LocalizationExportJob(job.JobTitle)
                    {
                        SourceLanguageId = sourceLanguageId,
                        TargetLanguageIds = listOfLanguageIds,
                        Items = itemList,
                        XliffVersion = RequestInformation.XliffVersion,
                    };

                    ExportForTranslation(exportJob);
                }
                else
                {
                    // no content to export
                    string languageName = "unknown";
                    // The language name falls back to "unknown" when the source locale is not
                    // enabled; it fills the "msg no content for lang" message together with the
                    // numeric id.
                    LocaleData locale = localeApi.GetEnabledLocale(sourceLanguageId);
                    if (locale != null)
                    {
                        languageName = locale.CombinedName;
                    }
                    jobFactory.CreateInformationEntry(job, string.Format(GetMessage("msg no content for lang"), languageName, sourceLanguageId), sourceLanguageId);
                    job.CompleteJob();
                    jobFactory.Update(job);
                }
                completed = true;
            }
            catch (DBConcurrencyException)
            {
                // do nothing, an user event could have modified the job after
                // export but before here.
                completed = true;
            }
            catch (Exception ex)
            {
                // A failure is recorded on the job and the job is cancelled before the exception
                // is passed to ThrowException.
                if (job != null)
                {
                    jobFactory.CreateInformationEntry(job, ex, sourceLanguageId);
                    job.CancelJob();
                    jobFactory.Update(job);
                }
                EkException.ThrowException(ex);
            }
            finally
            {
                if (!completed && job != null)
                {
                    job.CancelJob();
                    jobFactory.Update(job);
                }
            }
        }

        /// <summary>
        /// Loads a folder's exportable content in one language and maps each record to a
        /// localizable item. CMS content becomes Content, catalog entries become Product and assets
        /// become Asset. Records of any other type are dropped. An empty or null result gives an
        /// empty list. assocLanguageIds is attached unchanged to every item.
        /// </summary>
        public List<LocalizableItem> GetFolderContents(long folderId, bool includeSubfolders, int languageId, List<int> assocLanguageIds, int contentType)
        {
            List<LocalizableItem> itemList = null;
            List<ContentData> contentList = null;
            try
            {
                LocalizationObjectDal objItem = new LocalizationObjectDal(RequestInformation);
                contentList = objItem.GetFolderContentListForExport(languageId, folderId, contentType, includeSubfolders);
                itemList = new List<LocalizableItem>();

                if (contentList != null && contentList.Count > 0)
                {
                    foreach (ContentData contentData in contentList)
                    {
                        // The checks run in order, so a type matched as CMS content is never
                        // tested as a catalog or asset type.
                        if (EkConstants.IsCmsContentType(contentData.ContType, false))
                        {
                            LocalizableItem item = new LocalizableItem(LocalizableCmsObjectType.Content, contentData.Id, assocLanguageIds);
                            itemList.Add(item);
                        }
                        else if (contentData.ContType == (int)EkEnumeration.CMSContentType.Catalog)
                        {
                            LocalizableItem item = new LocalizableItem(LocalizableCmsObjectType.Product, contentData.Id, assocLanguageIds);
                            itemList.Add(item);
                        }
                        else if (EkConstants.IsAssetContentType(contentData.ContType, false))
                        {
                            LocalizableItem item = new LocalizableItem(LocalizableCmsObjectType.Asset, contentData.Id, assocLanguageIds);
                            itemList.Add(item);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return itemList;
        }
        #endregion

        #region Export menus for translation async functions...

        /// <summary>
        /// Queues an export of the menu system. The job title stays empty, and the worker exports
        /// one system-menu item and one user-menu item.
        /// </summary>
        public long StartExportMenusForTranslation(string listOfLanguageIDs)
        {
            Ensure(ref jobFactory);

            // get job title
            job = jobFactory.CreateJobEntry(LocalizationJobDataSet.LocalizationJobRow.Types.ExportMenusFromXml, string.Empty, LocalizationJobDataSet.LocalizationJobRow.States.Pending);

            // set up thread data
            ExportMenusThreadParameters exportData = new ExportMenusThreadParameters();
            exportData.ListOfLanguageIDs = listOfLanguageIDs;
            exportData.SourceLanguageId = RequestInformation.ContentLanguage;

            // start job
            Thread processThread = new Thread(new ParameterizedThreadStart(ExportMenusForTranslationThreaded));
            processThread.Start(exportData);

            // return job id
            if (job != null)
            {
                return job.JobID;
            }
            return 0;
        }

        /// <summary>
        /// Entry point of the menu export thread; same context restore and event-log handling as
        /// the other wrappers.
        /// </summary>
        private void ExportMenusForTranslationThreaded(object state)
        {
            try
            {
                ExportMenusThreadParameters exportData = (state as ExportMenusThreadParameters);
                HttpContext.Current = exportData.HttpContext;
                ExportMenusForTranslation(exportData);
            }
            catch (Exception ex)
            {
                try
                {
                    EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error);
                }
                catch { } // ignore exception
            }
        }

        private class ExportMenusThreadParameters : ExportThreadParameters
        {
            public string ListOfLanguageIDs;
            public int SourceLanguageId;
        }

        /// <summary>
        /// Builds the two menu items and runs the common export.
        /// </summary>
        private void ExportMenusForTranslation(ExportMenusThreadParameters p)
        {
            // extract xliff
            List<int> listOfLanguageIDs = p.ListOfLanguageIDs.Split(',').ToList().ConvertAll<int>(id => Convert.ToInt32(id));
            List<LocalizableItem> itemList = new List<LocalizableItem>(1);
            // Menus are not single objects, so -1 stands in as their id. Later, the skeleton name
            // uses "s" for it and the skeleton row uses ItemCount as its reference id.
            itemList.Add(new LocalizableItem(LocalizableCmsObjectType.MenuSystem, -1));
            itemList.Add(new LocalizableItem(LocalizableCmsObjectType.MenuUser, -1));
            var exportJob = new LocalizationExportJob(job.JobTitle)
            {
                SourceLanguageId = p.SourceLanguageId,
                TargetLanguageIds = listOfLanguageIDs,
                Items = itemList,
                XliffVersion = RequestInformation.XliffVersion,
            };

            ExportForTranslation(exportJob);
        }
        #endregion

        #region Export taxonomy for translation async functions...

        /// <summary>
        /// Queues an export of the whole taxonomy system under an empty job title.
        /// </summary>
        public long StartExportTaxonomyForTranslation(string listOfLanguageIDs)
        {
            Ensure(ref jobFactory);

            // get job title
            job = jobFactory.CreateJobEntry(LocalizationJobDataSet.LocalizationJobRow.Types.ExportTaxonomyFromXml, string.Empty, LocalizationJobDataSet.LocalizationJobRow.States.Pending);

            // set up thread data
            ExportTaxonomyThreadParameters exportData = new ExportTaxonomyThreadParameters();
            exportData.ListOfLanguageIDs = listOfLanguageIDs;
            exportData.SourceLanguageId = RequestInformation.ContentLanguage;

            // start job
            Thread processThread = new Thread(new ParameterizedThreadStart(ExportTaxonomyForTranslationThreaded));
            processThread.Start(exportData);

            // return job id
            if (job != null)
            {
                return job.JobID;
            }
            return 0;
        }

        /// <summary>
        /// Entry point of the taxonomy export thread; same pattern as the other wrappers.
        /// </summary>
        private void ExportTaxonomyForTranslationThreaded(object state)
        {
            try
            {
                ExportTaxonomyThreadParameters exportData = (state as ExportTaxonomyThreadParameters);
                HttpContext.Current = exportData.HttpContext;
                ExportTaxonomyForTranslation(exportData);
            }
            catch (Exception ex)
            {
                try
                {
                    EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error);
                }
                catch { } // ignore exception
            }
        }

        private class ExportTaxonomyThreadParameters : ExportThreadParameters
        {
            public string ListOfLanguageIDs;
            public int SourceLanguageId;
        }

        /// <summary>
        /// Exports a single TaxonomySystem item with id -1, which the later steps treat like the
        /// menu items.
        /// </summary>
        private void ExportTaxonomyForTranslation(ExportTaxonomyThreadParameters p)
        {
            // extract xliff
            List<int> listOfLanguageIDs = p.ListOfLanguageIDs.Split(',').ToList().ConvertAll<int>(id => Convert.ToInt32(id));
            List<LocalizableItem> itemList = new List<LocalizableItem>(1);
            itemList.Add(new LocalizableItem(LocalizableCmsObjectType.TaxonomySystem, -1));
            var exportJob = new LocalizationExportJob(job.JobTitle)
            {
                SourceLanguageId = p.SourceLanguageId,
                TargetLanguageIds = listOfLanguageIDs,
                Items = itemList,
                XliffVersion = RequestInformation.XliffVersion,
            };

            ExportForTranslation(exportJob);
        }
        #endregion

        #region Export common...

        /// <summary>
        /// Running counters for one export. It is a struct, so every method that updates it takes
        /// it by ref; a copy would lose the counts. ErrorCountInSkeleton is reset for each
        /// skeleton, while ErrorCount accumulates over the whole job.
        /// </summary>
        private struct Stats
        {
            public int ErrorCount;
            public int SklCount;
            public int XlfCount;
            public int ErrorCountInSkeleton;
            public LocalizationExportJob L10nExportJob;
            public AutomatedImportHelper automatedImportHelper;
        }

        /// <summary>
        /// Holds the sub-job and LocalizationImport instance used to import pre-filled targets
        /// during the export. It is created by the first machine-translated or pseudo-localized
        /// target. Its stats are passed by ref to each import, so the import error count builds up
        /// here and later decides how the import sub-job ends.
        /// </summary>
        private class AutomatedImportHelper
        {
            public LocalizationImport.Stats stats;
            public LocalizationImport importApi;
            public LocalizationJobDataSet.LocalizationJobRow job;

            public AutomatedImportHelper(LocalizationJobDataSet.LocalizationJobRow automatedMergeJob, string auxFilesPath, EkRequestInformation reqInfo, HttpServerUtility currentServer)
            {
                stats.ErrorCount = 0;
                importApi = new LocalizationImport(reqInfo, currentServer);
                // The importer is pointed at the export's auxiliary files folder before any file
                // is imported.
                importApi.Initialize(auxFilesPath);
                job = automatedMergeJob;
            }
        }
        /// <summary>
        /// Extension object exposed to the prefilter stylesheet under the prefilterskl URN. It
        /// keeps a running unit number. One instance serves every skeleton of this export, so
        /// numbering restarts only when the stylesheet calls resetUnitId.
        /// </summary>
        private class PrefilterSklExtObj
        {
            private int unitId = 0;
            public int generateNextUnitId()
            {
                unitId++;
                return unitId;
            }
            public int getUnitId()
            {
                return unitId;
            }
            public int resetUnitId()
            {
                unitId = 0;
                return unitId;
            }
        }
        /// <summary>
        /// Per-skeleton scratch data shared across its target locales: the current XLIFF text and
        /// the language it was last retargeted to. PrevTargetLangId starts as the source language
        /// id.
        /// </summary>
        private class TargetState
        {
            public string Xliff = string.Empty;
            public string PrevTargetLang = string.Empty;
            public int PrevTargetLangId;
            public bool PrevPrefillTarget;
            public bool containsLocaleSpecificContent;

            public TargetState(int languageId)
            {
                PrevTargetLangId = languageId;
            }
        }

        /// <summary>
        /// Stylesheet names: the prefilter applied to every skeleton, and the skeleton-to-XLIFF
        /// transform whose {0} is the XLIFF version.
        /// </summary>
        private const string PrefilterSklXsltFileName = "prefilterSkl.xslt";
        private const string SklToXliffXsltFileNameFormat = "extractSklToXliff{0}.xslt";
        /// <summary>
        /// Language code used when the source locale is not enabled, and as the initial targetlang
        /// parameter.
        /// </summary>
        private const string DefaultXmlLang = "en-US";

        /// <summary>
        /// Base for every worker-thread parameter object. The constructor reads
        /// HttpContext.Current, so it must run while a request is being handled, before the thread
        /// starts; on a thread without a context it would fail.
        /// </summary>
        private abstract class ExportThreadParameters
        {
            public ExportThreadParameters()
            {
                //force parameters to be sent in ASP.Net.
                //It is necessary for IIS7 context recognition. WFE-2136
                int count = HttpContext.Current.Request.Form.Count + HttpContext.Current.Request.QueryString.Count + HttpContext.Current.Request.ServerVariables.Count;
                HttpContext = HttpContext.Current;
            }

            public HttpContext HttpContext { get; private set; }
        }

        /// <summary>
        /// Parameters for the generic export, which carry a fully built LocalizationExportJob.
        /// </summary>
        private class ExportJobThreadParameters : ExportThreadParameters
        {
            public ExportJobThreadParameters(LocalizationExportJob exportJob)
            {
                ExportJob = exportJob;
            }

            public LocalizationExportJob ExportJob { get; private set; }
        }

        /// <summary>
        /// Creates the job factory on first use; each Start method calls this before touching
        /// jobFactory.
        /// </summary>
        private void Ensure(ref LocalizationJobFactory memberObject)
        {
            if (memberObject == null)
            {
                memberObject = new LocalizationJobFactory(RequestInformation);
            }
        }

        /// <summary>
        /// Queues a prepared export job on the thread pool, unlike the other Start methods, which
        /// create dedicated threads. The job title is the export job's own title, truncated to the
        /// column length.
        /// </summary>
        public long StartExportForTranslation(LocalizationExportJob exportJob)
        {
            Ensure(ref jobFactory);

            // get job title
            string strName = exportJob.JobTitle;
            // Same end-preserving truncation as the folder export: "..." plus the last (limit - 3)
            // characters.
            int maxJobTitleLength = jobFactory.JobDataTable.JobTitleColumn.MaxLength;
            if (strName.Length > maxJobTitleLength)
            {
                strName = "..." + strName.Substring(strName.Length - maxJobTitleLength + 3);
            }
            job = jobFactory.CreateJobEntry(LocalizationJobDataSet.LocalizationJobRow.Types.Export, strName, LocalizationJobDataSet.LocalizationJobRow.States.Pending);

            // start job
            ThreadPool.QueueUserWorkItem(new WaitCallback(ExportForTranslationThreaded), new ExportJobThreadParameters(exportJob));

            // return job id
            if (job != null)
            {
                return job.JobID;
            }
            return 0;
        }

        /// <summary>
        /// Thread-pool callback. It restores the request context, runs the export, and writes any
        /// failure to the event log.
        /// </summary>
        private void ExportForTranslationThreaded(object state)
        {
            try
            {
                ExportJobThreadParameters exportData = (state as ExportJobThreadParameters);
                HttpContext.Current = exportData.HttpContext;
                ExportForTranslation(exportData.ExportJob);
            }
            catch (Exception ex)
            {
                try
                {
                    EkException.WriteToEventLog(ex.Message, EventLogEntryType.Error);
                }
                catch { } // ignore exception
            }
        }

        /// <summary>
        /// Main export pipeline. Job step 1 extracts a skeleton and XLIFFs per item into a sub-job;
        /// step 2 zips per language; an automated import sub-job adds a step when targets were
        /// pre-filled. DBConcurrencyException counts as completion. Other exceptions cancel the job
        /// and are passed on. The finally block settles every sub-job still open.
        /// </summary>
        private void ExportForTranslation(LocalizationExportJob exportJob)
        {
            LocalizationJobDataSet.LocalizationJobRow subJob = null;
            bool completed = false;
            Stats stats;
            stats.ErrorCount = 0;
            stats.SklCount = 0;
            stats.XlfCount = 0;
            stats.ErrorCountInSkeleton = 0;
            stats.L10nExportJob = exportJob;
            stats.automatedImportHelper = null;

            // A non-positive source language in the export job falls back to the request's content
            // language.
            int sourceLanguageId = exportJob.SourceLanguageId;
            if (sourceLanguageId <= 0)
            {
                sourceLanguageId = RequestInformation.ContentLanguage;
            }
            // -1 is passed to plug-in events when no job row exists.
            long jobId = job != null ? job.JobID : -1;

            try
            {
                LocalizationObject objL10nBiz = new LocalizationObject(RequestInformation);
                InitLocalizationData(string.Empty); // not used in xliff mode

                // Both names depend on the job's XLIFF version: the transform stylesheet, and the
                // "{0}{1}_{2}" file name format with a .xlf or .xml extension.
                string sklToXliffXsltFileName = GetXsltFilePath(SklToXliffXsltFileNameFormat, exportJob.XliffVersion);
                string strXliffFilenameFormat = GetXliffFilenameFormat(exportJob.XliffVersion);
                string cancellationMessage = string.Empty;

                // execute plug-in event
                if (!OnBeforeExport(jobId, exportJob, xliffPath, out cancellationMessage))
                {
                    // A plug-in cancellation returns before the job is started; the finally block
                    // below then cancels the still-pending job row.
                    if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                    {
                        jobFactory.CreateInformationEntry(job, cancellationMessage, RequestInformation.ContentLanguage);
                    }
                    return;
                }

                // The source language code goes to the transform as sourcelang and falls back to
                // DefaultXmlLang when the locale is not enabled.
                string sourceLangCode = DefaultXmlLang;
                LocaleData sourceLocale = localeApi.GetEnabledLocale(sourceLanguageId);
                if (sourceLocale != null)
                {
                    sourceLangCode = sourceLocale.XmlLang;
                }

                // When the first item is a Taxonomy and no target languages were given, the
                // targets are the languages that taxonomy exists in. In every other case they are
                // the requested language ids. The result may be null, which later switches each
                // item to its own languages.
                List<LocaleData> targetLocales = exportJob.Items.Count > 0 && exportJob.Items[0].LocalizableType == LocalizableCmsObjectType.Taxonomy && exportJob.TargetLanguageIds == null ?
                    localeApi.GetEnabledLocales(objL10nBiz.GetObjectLanguages(LocalizableCmsObjectType.Taxonomy, exportJob.Items[0].Id)) :
                    localeApi.GetEnabledLocales(exportJob.TargetLanguageIds);
                // Copy of the targets that per-item languages are added to.
                // ZipSameLanguagesTogether uses it so that languages added by single items also
                // get archives.
                List<LocaleData> xliffTargetLocales = targetLocales != null ? new List<LocaleData>(targetLocales) : new List<LocaleData>();

                // Initial transform parameters. CreateXliff replaces "original" per skeleton, and
                // CreateXliffTarget replaces "targetlang" per locale.
                xsltArgs.AddParam("original", string.Empty, string.Empty);
                xsltArgs.AddParam("sourcelang", string.Empty, sourceLangCode);
                xsltArgs.AddParam("targetlang", string.Empty, DefaultXmlLang);

                // Marks the job started under this export's subdirectory and timestamp, at step 1.
                job.Directory = subdirectoryName;
                job.StartJob();
                job.StartTime = jobTimestamp;
                job.CurrentStep = 1;
                jobFactory.Update(job);

                // Expands taxonomies, folders and references into a flat list without duplicates.
                List<LocalizableItem> list = GetList(exportJob);

                // execute plug-in event
                OnGetExportList(jobId, exportJob, list);

                int count = list.Count;
                // The extract sub-job's step total is the number of expanded items.
                subJob = jobFactory.CreateSubJobEntry(job, LocalizationJobDataSet.LocalizationJobRow.Types.Extract, job.JobTitle, count);
                subJob.StartJob();

                for (int i = 0; i < count; i++)
                {
                    LocalizableItem item = list[i];
                    try
                    {
                        // A fresh localizable object gives the item's current localization state
                        // in the source language.
                        ILocalizable localizableObject = LocalizableFactory.Create(RequestInformation, item, sourceLanguageId);
                        LocalizationState locState = localizableObject.LocalizationState;
                        bool isReferenced = false;
                        cancellationMessage = string.Empty;
                        // When a plug-in cancels an item, it is skipped and its message is logged;
                        // OnAfterExportItem still runs through the finally block.
                        if (OnBeforeExportItem(jobId, item, locState, out cancellationMessage))
                        {
                            // The object is rebuilt only when the item was not already
                            // NotLocalized and plug-ins exist, because a plug-in may have changed
                            // its state.
                            if (locState != LocalizationState.NotLocalized && StrategyList.Count > 0)
                            {
                                // refetch localization state as plug-in may have localized this item
                                localizableObject = LocalizableFactory.Create(RequestInformation, item, sourceLanguageId);
                                locState = localizableObject.LocalizationState;
                            }
                            // Not-localized and out-of-date items are exported. Up-to-date
                            // localized items are exported only when the job asks for machine
                            // translation or pseudo-localization. An up-to-date item in a plain
                            // export is skipped, and the sub-job step is not advanced for it.
                            if (LocalizationState.NotLocalized == locState
                                || LocalizationState.LocalizedOutOfDate == locState
                                || ((exportJob.MachineTranslate || exportJob.PseudoLocalize) && LocalizationState.Localized == locState))
                            {
                                subJob.CurrentStep = i + 1;
                                jobFactory.Update(subJob);

                                // Starts from the job-level targets; item-level languages can
                                // replace them below.
                                List<LocaleData> renamedTargetLocales = targetLocales;
                                List<int> targetLanguageIds = item.LanguageIds;
                                if (targetLanguageIds != null)
                                {
                                    // An empty item language list, or one holding only the source
                                    // language (for example [source]), counts as no override.
                                    if (targetLanguageIds.Count == 0 ||
                                        (1 == targetLanguageIds.Count && sourceLanguageId == targetLanguageIds[0]))
                                    {
                                        targetLanguageIds = null;
                                    }
                                }
                                // Job-level targets are null only when the locale lookup returned
                                // null. The object's own languages are used then, except for
                                // referenced items that already carry NeedsTranslation data.
                                if (renamedTargetLocales == null)
                                {
                                    targetLanguageIds = objL10nBiz.GetObjectLanguages(item.LocalizableType, item.Id);
                                    if (targetLanguageIds != null)
                                    {
                                        if (targetLanguageIds.Count == 0 ||
                                            (1 == targetLanguageIds.Count && sourceLanguageId == targetLanguageIds[0]) ||
                                            (item.ReferencedBy != null && item.NeedsTranslation != null))
                                        {
                                            targetLanguageIds = null;
                                        }
                                        else
                                        {
                                            isReferenced = true;
                                        }
                                    }
                                    else
                                    {
                                        isReferenced = true;
                                    }
                                }
                                // Item-level languages replace the job targets for this item and
                                // are merged into xliffTargetLocales through the locale comparer,
                                // so no locale appears twice.
                                if (targetLanguageIds != null)
                                {
                                    renamedTargetLocales = localeApi.GetEnabledLocales(targetLanguageIds);
                                    // include new targets
                                    xliffTargetLocales = xliffTargetLocales.Union(renamedTargetLocales, new LocaleData.EqualityComparer()).ToList();
                                    isReferenced = true;
                                }

                                // Drops the source locale from this item's languages. This edits
                                // the list taken from the item or the object, and removes the
                                // matching entry from xliffTargetLocales by its Remove semantics.
                                if (isReferenced && renamedTargetLocales != null)
                                {
                                    // Remove source locale from list of locales being exported - for cases like a translatable reference to an object having module records in the same language as the object as a whole
                                    if (renamedTargetLocales.FindAll(delegate(LocaleData x)
                                    {
                                        return x.Id == sourceLocale.Id;
                                    }).Count > 0)
                                    {
                                        targetLanguageIds.Remove(sourceLocale.Id);
                                        xliffTargetLocales.Remove(sourceLocale);
                                    }
                                }

                                // An item that ends with no target locales produces no skeleton or
                                // XLIFF.
                                if (renamedTargetLocales != null)
                                {
                                    CreateXliff(item, localizableObject, sourceLocale, renamedTargetLocales, subJob, sklToXliffXsltFileName, strXliffFilenameFormat, ref stats);
                                }
                            }
                        }
                        else
                        {
                            if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                            {
                                jobFactory.CreateInformationEntry(job, cancellationMessage, sourceLanguageId);
                            }
                        }
                    }
                    finally
                    {
                        // execute plug-in event
                        OnAfterExportItem(jobId, item);
                    }
                }

                // Adds the number of skeletons to the sub-job title; three skeletons turn "Title"
                // into "Title (3)". Any counted error marks the sub-job as completed with errors.
                if (subJob != null)
                {
                    // Replace the existing title with a more descriptive title that includes
                    // the number of items exported to xliff
                    subJob.JobTitle = string.Format("{0} ({1})", subJob.JobTitle, stats.SklCount);
                    if (0 == stats.ErrorCount)
                    {
                        subJob.CompleteJob();
                    }
                    else
                    {
                        subJob.CompleteJobWithErrors();
                    }
                    jobFactory.Update(subJob);
                }

                // Step 2 is compression. It is skipped when no XLIFF file was written, so no
                // archives are produced.
                job.CurrentStep = 2;
                jobFactory.Update(job);
                int compressedErrorCount = 0;
                if (stats.XlfCount > 0)
                {
                    // zip xliff files to target language
                    ZipSameLanguagesTogether(sourceLanguageId, xliffTargetLocales, xliffPath, strXliffFilenameFormat, exportJob.MaxCompressedFileSize, out compressedErrorCount);
                }

                // Extraction errors and per-language compression errors together decide how the
                // job completes.
                if (stats.ErrorCount + compressedErrorCount == 0)
                {
                    job.CompleteJob();
                }
                else
                {
                    job.CompleteJobWithErrors();
                }
                jobFactory.Update(job);
                completed = true;
            }
            catch (DBConcurrencyException)
            {
                // If an exception occurs here, a task done event likely canceled the job
                // while we were working on it.
                completed = true;
            }
            catch (Exception ex)
            {
                if (job != null)
                {
                    jobFactory.CreateInformationEntry(job, ex, sourceLanguageId);
                    job.CancelJob();
                    jobFactory.Update(job);
                }

                EkException.ThrowException(ex);
            }
            finally
            {
                // A sub-job left running by an exception or an early exit is cancelled so it does
                // not stay open.
                if (subJob != null && !LocalizationJobDataSet.LocalizationJobRow.IsJobDone((LocalizationJobDataSet.LocalizationJobRow.States)subJob.State))
                {
                    subJob.CancelJob();
                    jobFactory.Update(subJob);
                }
                subJob = null;

                // Settles the automated import sub-job. It is cancelled when the export did not
                // complete, and otherwise completed with or without errors according to the import
                // error count. The main job then advances a step, and the helper is released.
                if (stats.automatedImportHelper != null && stats.automatedImportHelper.job != null)
                {
                    // merge/import completion
                    LocalizationJobDataSet.LocalizationJobRow importJob = stats.automatedImportHelper.job;
                    if (importJob != null)
                    {
                        if (!completed)
                        {
                            importJob.CancelJob();
                        }
                        else if (0 == stats.automatedImportHelper.stats.ErrorCount)
                        {
                            importJob.CompleteJob();
                        }
                        else
                        {
                            importJob.CompleteJobWithErrors();
                        }
                        jobFactory.Update(importJob);

                        // main job completion
                        job.CurrentStep += 1;
                        jobFactory.Update(job);
                        // cleanup
                        stats.automatedImportHelper.job = null;
                        stats.automatedImportHelper.importApi = null;
                        stats.automatedImportHelper = null;
                    }
                }

                // Any job row not yet in a final state is cancelled here, for example after the
                // OnBeforeExport cancellation, which returns before StartJob.
                if (job != null && !LocalizationJobDataSet.LocalizationJobRow.IsJobDone((LocalizationJobDataSet.LocalizationJobRow.States)job.State))
                {
                    job.CancelJob();
                    jobFactory.Update(job);
                }

                // execute plug-in event
                OnAfterExport(jobId);
            }
        }

        /// <summary>
        /// Expands the job's items, starting from an empty accumulator, using the job's own source
        /// language id.
        /// </summary>
        internal List<LocalizableItem> GetList(LocalizationExportJob exportJob)
        {
            return ProcessList(exportJob.Items, exportJob.SourceLanguageId, new List<LocalizableItem>());
        }

        /// <summary>
        /// Recursively flattens items into processedList. Taxonomy and Folder entries are replaced
        /// by their contents. Content-like items are added once and then followed into the items
        /// they reference. Other types are added once without expansion. Items already present are
        /// matched through LocalizableItem.EqualityComparer, so a reference cycle stops at its
        /// second visit.
        /// </summary>
        private List<LocalizableItem> ProcessList(List<LocalizableItem> list, int sourceLanguageId, List<LocalizableItem> processedList)
        {
            DataIO.LocaleTaxonomyDal taxDataRW = null;
            LocalizableItem existingItem;
            LocalizableItem.EqualityComparer itemComparer = new LocalizableItem.EqualityComparer();

            foreach (LocalizableItem item in list)
            {
                switch (item.LocalizableType)
                {
                    case LocalizableCmsObjectType.Taxonomy:
                        // expand taxonomy into items
                        if (taxDataRW == null)
                        {
                            taxDataRW = new DataIO.LocaleTaxonomyDal(RequestInformation);
                        }
                        // The item's Recursive flag controls whether child taxonomy categories are
                        // included.
                        List<LocalizableItem> newSubList = taxDataRW.GetList(item.Id, sourceLanguageId, item.Recursive);
                        processedList = ProcessList(newSubList, sourceLanguageId, processedList);
                        break;
                    case LocalizableCmsObjectType.Folder:
                        // expand folders into items
                        List<LocalizableItem> newSubList2 = GetFolderContents(item.Id, item.Recursive, sourceLanguageId, item.LanguageIds, -1);
                        processedList = ProcessList(newSubList2, sourceLanguageId, processedList);
                        break;
                    case LocalizableCmsObjectType.Content:
                    case LocalizableCmsObjectType.Asset:
                    case LocalizableCmsObjectType.Form:
                    case LocalizableCmsObjectType.Module:
                        // A duplicate only merges its ReferencedBy into the first occurrence,
                        // which keeps the first item's position and data.
                        existingItem = processedList.Find(t => itemComparer.Equals(item, t));
                        if (existingItem != null)
                        {
                            // only way this is reachable is if two parents reference
                            existingItem.AddReferencedBy(item.ReferencedBy);
                        }
                        else
                        {
                            // An item reached through a reference gets a NeedsTranslation entry of
                            // false for the source language before it is added.
                            if (item.ReferencedBy != null)
                            {
                                if (item.NeedsTranslation == null)
                                {
                                    item.NeedsTranslation = new Dictionary<int, bool>();
                                }
                                item.NeedsTranslation.Add(sourceLanguageId, false);
                            }
                            processedList.Add(item);
                            // Factor in referenced items
                            List<LocalizableItem> refItems = ((LocalizableContent)LocalizableFactory.Create(RequestInformation, item, sourceLanguageId)).GetReferencedItems(item);
                            // Referenced items are stored on the parent and expanded depending on
                            // the accumulator. The factory result is cast to LocalizableContent
                            // for all four of these types.
                            if (refItems != null && refItems.Count > 0)
                            {
                                item.References = refItems;
                                processedList = ProcessList(refItems, sourceLanguageId, processedList);
                            }
                        }
                        break;
                    default:
                        // For other types, duplicates also merge their ReferencedBy and nothing is
                        // expanded.
                        existingItem = processedList.Find(t => itemComparer.Equals(item, t));
                        if (existingItem != null)
                        {
                            // only way this is reachable is if two parents reference non-content items
                            existingItem.AddReferencedBy(item.ReferencedBy);
                        }
                        else
                        {
                            processedList.Add(item);
                        }
                        break;
                }
            }

            return processedList;
        }

        /// <summary>
        /// Serializes one object into a skeleton, prefilters it, registers a skeleton row, and
        /// writes one XLIFF per target locale that needs translation. An empty skeleton produces
        /// nothing. Errors raise stats.ErrorCount and are stored on the skeleton row, or on a new
        /// information entry when the row was never created.
        /// </summary>
        private void CreateXliff(
        LocalizableItem sourceItem,
        ILocalizable sourceObject,
        LocaleData sourceLocale,
        List<LocaleData> targetLocales,
        LocalizationJobDataSet.LocalizationJobRow objJobExtract,
        string sklToXliffXsltFilePath,
        string strXliffFilenameFormat,
        ref Stats stats)
        {
            LocalizationJobDataSet.LocalizationSkeletonRow objSkl = null;
            try
            {
                LocalizationJobDataSet.LocalizationSkeletonRow.Types objType = sourceObject.SkeletonType;
                string strType = sourceObject.TypeAbbrev;
                DateTime modifiedDate = sourceObject.DateModified;

                string strSourceLangCode = sourceLocale.XmlLang;

                // The serializer writes into xliffPath and the auxiliary files folder below it.
                if (xliffSkeleton == null)
                {
                    xliffSkeleton = new XliffSkeleton(RequestInformation, xliffPath, Common.EkFunctions.QualifyURL(xliffPath, AuxFilesDirectory));
                }
                // The job timestamp is passed in, so every skeleton of one export shares it.
                string strSkeleton = xliffSkeleton.Serialize(sourceObject, jobTimestamp);

                if (strSkeleton.Length > 0)
                {
                    if (prefilterXsltFilePath == null)
                    {
                        prefilterXsltFilePath = GetXsltFilePath(PrefilterSklXsltFileName, string.Empty);
                    }
                    // The argument list is built once, so every skeleton goes through the same
                    // PrefilterSklExtObj.
                    if (prefilterXsltArgs == null) // arglist reused so only do once
                    {
                        prefilterXsltArgs = new ArgumentList();
                        prefilterXsltArgs.AddExtensionObject(@"urn:jallavik:extension-object:prefilterskl", new PrefilterSklExtObj());
                    }
                    strSkeleton = EkXml.XSLTransform(strSkeleton, prefilterXsltFilePath, true, false, prefilterXsltArgs, false, null, RequestInformation.ApplicationPath, false);

                    // Objects with id -1, such as the menu and taxonomy systems, use "s" in file
                    // names.
                    string strId = (-1 == sourceObject.Id) ? "s" : sourceObject.Id.ToString();
                    String fileName = string.Format(SkeletonFileNameFormat, strType, strId, strSourceLangCode);

                    // The skeleton URL is relative to the job subdirectory. After plug-ins have
                    // had a chance to change it, it becomes the "original" transform parameter;
                    // the old value is removed first so only one remains.
                    string urlInfo = Common.EkFunctions.QualifyURL(subdirectoryName, fileName);
                    OnCreateSkeleton(job.JobID, ref urlInfo, ref strSkeleton, sourceObject.LocalizableType, sourceObject.Id);

                    // Fudge in value for TellaraXslExt:MakeAbsoluteUrls
                    xsltArgs.RemoveParam("original", string.Empty);
                    xsltArgs.AddParam("original", string.Empty, urlInfo);

                    stats.SklCount++;

                    // Reset for each skeleton so that CreateXliffTarget counts errors starting
                    // from 1 for this skeleton.
                    stats.ErrorCountInSkeleton = 0;

                    // Objects with id -1 record their ItemCount as the reference id.
                    long refId = -1 == sourceObject.Id ? sourceObject.ItemCount : sourceObject.Id;
                    objSkl = jobFactory.CreateSkeletonEntry(objJobExtract, objType, refId, sourceObject.Title, sourceObject.LanguageId, modifiedDate, urlInfo, strSkeleton);
                    TargetState state = null;

                    // Replaces any earlier NeedsTranslation map, including the source-language
                    // entry ProcessList may have added, with fresh values for these targets.
                    if (sourceItem != null)
                    {
                        sourceItem.NeedsTranslation = new Dictionary<int, bool>();
                    }

                    foreach (LocaleData targetLocale in targetLocales)
                    {
                        // Each target is checked separately; only those that need translation get
                        // an XLIFF, but the answer is recorded for all of them.
                        bool needsTranslation = sourceObject.NeedsTranslationToLanguage(targetLocale.Id);

                        if (sourceItem != null)
                        {
                            // Removing and re-adding overwrites the entry, so a repeated locale
                            // keeps its last answer instead of throwing on Add.
                            if (sourceItem.NeedsTranslation.ContainsKey(targetLocale.Id))
                            {
                                sourceItem.NeedsTranslation.Remove(targetLocale.Id);
                                sourceItem.NeedsTranslation.Add(targetLocale.Id, needsTranslation);
                            }
                            else
                            {
                                sourceItem.NeedsTranslation.Add(targetLocale.Id, needsTranslation);
                            }
                        }

                        // Pseudo locales, whose XmlLang contains "-x-pseudo", tell the automated
                        // import to copy the file instead of moving it.
                        bool copyFileInsteadOfMove = targetLocale.XmlLang.Contains("-x-pseudo");

                        if (needsTranslation)
                        {
                            CreateXliffTarget(sourceLocale, targetLocale, sourceObject, objSkl, strSkeleton, strType, sklToXliffXsltFilePath, strXliffFilenameFormat, ref stats, ref state, copyFileInsteadOfMove);
                        }
                    }
                }
            }
            catch (DBConcurrencyException dx)
            {
                // Concurrency conflicts are not counted here; they go up to ExportForTranslation,
                // which treats them as completion.
                throw dx;
            }
            catch (Exception ex)
            {
                stats.ErrorCount++;

                // No skeleton row exists yet, so the failure is recorded as an information entry
                // on the extract sub-job instead.
                if (objSkl == null)
                {
                    string title = string.Empty;
                    objSkl = jobFactory.CreateInformationEntry(objJobExtract, ex, sourceLocale.Id);
                    if (sourceObject != null)
                    {
                        title = sourceObject.Title;
                    }
                    string strErr = objSkl.ErrorMessage;
                    // For XML errors only the leading part of the message is kept: the text before
                    // the first "[", or before the first "<div" when no "[" appears after the
                    // start. For "bad tag [markup...]" this keeps "bad tag ".
                    if (ex is XmlException)
                    {
                        // extension method output follows xml
                        // render up to RTE area
                        int nest = strErr.IndexOf('[');
                        if (nest > 0)
                        {
                            strErr = strErr.Substring(0, nest);
                        }
                        else
                        {
                            // guess where generated content starts
                            nest = strErr.IndexOf("<div");
                            if (nest > 0)
                            {
                                strErr = strErr.Substring(0, nest);
                            }
                        }
                    }
                    // The final message reads like "Content ID=12 Title<br />message".
                    objSkl.SetErrorMessage(string.Format("{0} ID={1} {2}<br />{3}",
                        sourceObject.LocalizableType, sourceObject.Id, title, strErr));
                }
                else
                {
                    objSkl.SetErrorMessage(ex);
                }
            }
            finally
            {
                // The skeleton row is saved whether it was filled in or marked with an error.
                if (objSkl != null)
                {
                    jobFactory.Update(objSkl);
                }
                objSkl = null;
            }
        }

        /// <summary>
        /// Writes one target-language XLIFF for a skeleton and records a target row for it. The
        /// text is transformed with this locale as targetlang, then either pre-filled by plug-ins
        /// and merged, or matched against an earlier translation. After plug-ins run, the file is
        /// written and, when pre-filled, imported at once. Failures mark the skeleton and the
        /// target row with errors instead of stopping the other targets.
        /// </summary>
        private void CreateXliffTarget(
        LocaleData sourceLocale,
        LocaleData targetLocale,
        ILocalizable sourceObject,
        LocalizationJobDataSet.LocalizationSkeletonRow objSkl,
        string strSkeleton,
        string strType,
        string sklToXliffXsltFilePath,
        string strXliffFilenameFormat,
        ref Stats stats,
        ref TargetState state,
        bool copyFileInsteadOfMove)
        {
            // The caller passes in null for each skeleton, so this scratch state is created on the
            // first target and reused for the rest.
            if (state == null)
            {
                state = new TargetState(sourceObject.LanguageId);
                state.containsLocaleSpecificContent = strSkeleton.Contains("ektdesignns_localize");
            }
            int language = targetLocale.Id;
            string locale = targetLocale.Loc;
            DateTime dateModified = DateTime.MinValue;

            LocalizationJobDataSet.LocalizationTargetRow objItem = null;

            try
            {
                // The target row starts as Ready with no file name; the name is filled in once the
                // file is written.
                objItem = jobFactory.CreateTargetEntry(objSkl, language, dateModified, string.Empty, LocalizationJobDataSet.LocalizationTargetRow.States.Ready, objSkl.SkeletonID);

                try
                {
                    // Pre-filling applies when the whole job asks for it, or when the target
                    // locale's code marks it as a pseudo (-x-pseudo) or machine translation
                    // (-x-mt) locale.
                    bool pseudoLocalize = stats.L10nExportJob.PseudoLocalize || targetLocale.XmlLang.Contains("-x-pseudo");
                    bool machineTranslate = stats.L10nExportJob.MachineTranslate || targetLocale.XmlLang.Contains("-x-mt");
                    bool prefillTarget = pseudoLocalize || machineTranslate;

                    // build target translation
                    // note that this assumes the skeleton has been updated
                    // if there is a change in source
                    xsltArgs.RemoveParam("targetlang", string.Empty);
                    // Replaces the shared targetlang parameter for this locale and removes any
                    // prefilltarget parameter before the transform.
                    xsltArgs.AddParam("targetlang", string.Empty, locale);
                    xsltArgs.RemoveParam("prefilltarget", string.Empty);

                    string transformedXliff = EkXml.XSLTransform(strSkeleton, sklToXliffXsltFilePath, true, false, xsltArgs, false, null, RequestInformation.ApplicationPath, false);
                    // Strips the placeholder namespace declaration the transform leaves in the
                    // output.
                    state.Xliff = transformedXliff.Replace(" xmlns=\"DUMMY\"", string.Empty);
                    state.PrevTargetLangId = sourceObject.LanguageId;
                    state.PrevPrefillTarget = false;

                    // The transform output carries the source language id, and
                    // ReplaceTargetLanguageID swaps in this target's id.
                    state.Xliff = XliffSkeleton.ReplaceTargetLanguageID(state.Xliff, state.PrevTargetLangId, language);
                    state.PrevTargetLang = locale;
                    state.PrevTargetLangId = language;

                    // write xliff to file
                    string strId = (-1 == sourceObject.Id) ? "s" : sourceObject.Id.ToString();
                    // With the default format, type abbreviation T, id 42 and locale L give
                    // "T42_L.xlf".
                    string strXliffFilename = string.Format(strXliffFilenameFormat, strType, strId, locale);
                    string previousXliffUrlInfo = string.Empty;
                    // Machine translation runs first and pseudo-localization runs on its result,
                    // both on a copy. ProcessLocalizedSource then merges that copy into the
                    // untouched XLIFF.
                    if (prefillTarget)
                    {
                        string xliff = state.Xliff;

                        if (machineTranslate)
                        {
                            // machine translate
                            MachineTranslate(ref xliff, sourceObject, sourceLocale, targetLocale);
                        }
                        if (pseudoLocalize)
                        {
                            // pseudo-localize
                            PseudoLocalize(ref xliff, sourceObject, targetLocale);
                        }
                        state.Xliff = ProcessLocalizedSource(state.Xliff, xliff, ref stats);
                    }
                    else
                    {
                        // see if we have previous translation
                        MatchPreviousTranslation(sourceObject, targetLocale.Id, ref state.Xliff, ref stats, out previousXliffUrlInfo);
                    }

                    // Make sure source locale has content marked for translation, even if
                    // it is already marked translatable in the source. (This causes the translatable
                    // bit to be on for both source and target locales.)
                    if (sourceLocale.Id != language)
                    {
                        // Flags the object as out for translation into this language; this is
                        // skipped when the target equals the source.
                        locObjApi.MarkOutForTranslation(sourceObject.LocalizableType, sourceObject.Id, language, sourceObject.LanguageId);
                    }

                    // execute plug-in event
                    OnCreateXliff(job.JobID, ref strXliffFilename, ref state.Xliff, strSkeleton, previousXliffUrlInfo, sourceObject, sourceLocale, targetLocale);

                    // The plug-ins may have renamed or rewritten the XLIFF; the final name and
                    // text are what gets written and counted.
                    LocalizationCommon.WriteFile(xliffPath, strXliffFilename, state.Xliff);
                    stats.XlfCount++;

                    // update db with xliff information
                    objItem.FileName = strXliffFilename;
                    jobFactory.Update(objItem);

                    // release reference
                    objItem = null;

                    // import during merge/extraction
                    if (prefillTarget)
                    {
                        LocalizationJobDataSet.LocalizationJobRow importJob = null;
                        // The first pre-filled target creates the automated import sub-job and
                        // adds a step to the main job. Later ones only add a step to the existing
                        // import sub-job.
                        if (stats.automatedImportHelper == null)
                        {
                            ++job.TotalSteps;
                            importJob = jobFactory.CreateSubJobEntry(job, LocalizationJobDataSet.LocalizationJobRow.Types.ImportFromXml, GetMessage("paren automated"), 1);
                            importJob.StartJob();
                            stats.automatedImportHelper = new AutomatedImportHelper(importJob, Common.EkFunctions.QualifyURL(xliffPath, AuxFilesDirectory), RequestInformation, currentServer);
                        }
                        else
                        {
                            importJob = stats.automatedImportHelper.job;
                            ++importJob.TotalSteps;
                        }

                        // Each import advances the import sub-job by one step. The helper's stats
                        // go in by ref, so import errors accumulate there.
                        ++importJob.CurrentStep;
                        jobFactory.Update(importJob);

                        // import the file
                        stats.automatedImportHelper.importApi.ImportXliffFile(job.JobID, importJob, Common.EkFunctions.QualifyURL(xliffPath, strXliffFilename), ref stats.automatedImportHelper.stats, copyFileInsteadOfMove);
                    }
                }
                catch (Exception ex)
                {
                    stats.ErrorCount++;
                    stats.ErrorCountInSkeleton++;
                    // The first error gives the skeleton the plain "lbl error" text; later ones
                    // use "msg errors" with the count, for example 3 on the third failure.
                    if (1 == stats.ErrorCountInSkeleton)
                    {
                        objSkl.SetErrorMessage(GetMessage("lbl error"));
                    }
                    else
                    {
                        objSkl.SetErrorMessage(string.Format(GetMessage("msg errors"), stats.ErrorCountInSkeleton));
                    }
                    jobFactory.Update(objSkl);

                    // objItem is set to null once its file is saved, so a failure during the
                    // automated import marks only the skeleton, not the finished target row.
                    if (objItem != null)
                    {
                        objItem.SetErrorMessage(ex);
                        objItem.FileName = "Error";
                        objItem.State = Convert.ToInt32(LocalizationJobDataSet.LocalizationTargetRow.States.Error);
                    }
                }
            }
            finally
            {
                // Saves the target row when it was not already saved after the file write,
                // including rows marked as errors.
                if (objItem != null)
                {
                    jobFactory.Update(objItem);
                }
                objItem = null;
            }
        }

        /// <summary>
        /// Merge previous translation into the current xliff
        /// </summary>
        /// <param name="sourceObject">The localizable object.</param>
        /// <param name="targetLanguageId">Target language id.</param>
        /// <param name="xliff">The xliff content.</param>
        /// <returns>True if previous translation found; false if new translation.</returns>
        private bool MatchPreviousTranslation(ILocalizable sourceObject, int targetLanguageId, ref string xliff, ref Stats stats, out string translatedXliffFilePath)
        {
            // Looks up the file from the last import for this object, type and language. With none
            // found, it returns false and leaves the XLIFF unchanged. Otherwise the out path
            // becomes an absolute path under mergedPath, which the caller passes to OnCreateXliff;
            // the boolean result itself is not used there.
            translatedXliffFilePath = GetTranslatedXliffFileName(sourceObject.Id, sourceObject.SkeletonType, targetLanguageId);
            if (string.IsNullOrEmpty(translatedXliffFilePath))
            {
                return false;
            }

            // merge the files
            if (translatedXliffFilePath != "")
            {
                // The import folder is mapped once and then reused for every later match.
                if (mergedPath == null)
                {
                    mergedPath = MapPath(GetLocalizationImportUrl());
                }
                translatedXliffFilePath = Path.Combine(mergedPath, translatedXliffFilePath);

                try
                {
                    string strXsltFile = GetXsltFilePath(MatchTranslationXsltFormat, stats.L10nExportJob.XliffVersion);
                    ArgumentList xsltArgsMatch = new ArgumentList();
                    xsltArgsMatch.AddParam("previousXliffFile", string.Empty, translatedXliffFilePath);
                    // The stylesheet receives the earlier file's path and reads that file itself.
                    xliff = EkXml.XSLTransform(xliff, strXsltFile, true, false, xsltArgsMatch, false, null, RequestInformation.ApplicationPath, false);
                }
                catch (Exception)
                {
                    // A failed merge returns false; xliff keeps its previous value because it is
                    // assigned only after a successful transform.
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Get the xliff filename from the last merged job.
        /// </summary>
        /// <param name="objectId">Object id.</param>
        /// <param name="skeletonType">Skeleton type</param>
        /// <param name="targetLanguageId">Target locale id.</param>
        /// <returns>Filename.</returns>
        private string GetTranslatedXliffFileName(long objectId, LocalizationJobDataSet.LocalizationSkeletonRow.Types skeletonType, int targetLanguageId)
        {
            // Returns "Directory\FileName" from the first row the stored procedure returns for
            // ImportFromXml jobs. It is empty when there is no row or no file name. Database
            // errors are logged, and an empty name is returned.
            string filename = string.Empty;

            try
            {
                using (var con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = con.CreateCommand())
                    {
                        cmd.Parameters.Clear();
                        // The skeleton type enum and the target language identify which earlier
                        // import file belongs to this object.
                        cmd.Parameters.AddWithValue("@JobType", (int)LocalizationJobDataSet.LocalizationJobRow.Types.ImportFromXml);
                        // sourceItem.Id
                        cmd.Parameters.AddWithValue("@ItemId", objectId);
                        // objType
                        cmd.Parameters.AddWithValue("@ItemType", skeletonType);
                        // targetLocale.Id
                        cmd.Parameters.AddWithValue("@LanguageId", targetLanguageId);

                        cmd.CommandText = "l10n_LocalizationJobTable_GetItemFileName";
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        con.Open();
                        using (var reader = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            if (reader.Read())
                            {
                                string dir = EkFunctions.ReadDbString(reader["Directory"]);
                                string file = EkFunctions.ReadDbString(reader["FileName"]);
                                if (!string.IsNullOrEmpty(file))
                                {
                                    filename = Path.Combine(dir, file);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
            }

            return filename;
        }

        /// <summary>
        /// Builds the XLIFF file name format from the version: "1.0" gives "{0}{1}_{2}.xml", and
        /// any other value gives "{0}{1}_{2}.xlf". An empty version falls back to the request's
        /// XliffVersion.
        /// </summary>
        private string GetXliffFilenameFormat(string xliffVersion)
        {
            string xliffFilenameFormat = "{0}{1}_{2}.xlf";
            if (string.IsNullOrEmpty(xliffVersion))
            {
                // set default value
                xliffVersion = RequestInformation.XliffVersion;
            }
            if ("1.0" == xliffVersion)
            {
                xliffFilenameFormat = "{0}{1}_{2}.xml";
            }
            return xliffFilenameFormat;
        }

        /// <summary>
        /// Passes the content through every pseudo-localization plug-in in turn, each working on
        /// the previous one's output. A null object is reported as Content with id -1. A plug-in
        /// that throws is skipped, and the content keeps whatever state the earlier plug-ins left.
        /// </summary>
        private void PseudoLocalize(ref string content, ILocalizable localizableObject, LocaleData locale)
        {
            // call extensibility
            long id = -1;
            LocalizableCmsObjectType type = LocalizableCmsObjectType.Content;
            if (localizableObject != null)
            {
                id = localizableObject.Id;
                type = localizableObject.LocalizableType;
            }

            foreach (PseudoLocalizationStrategy strategy in PseudoLocalizationStrategyList)
            {
                try
                {
                    PseudoLocalizationStrategy.PseudoLocalizationEventArgs args = new PseudoLocalizationStrategy.PseudoLocalizationEventArgs(locale, type, id, RequestInformation);
                    strategy.PseudoLocalize(ref content, args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Same chaining for machine translation plug-ins, with both source and target locales
        /// passed in the args.
        /// </summary>
        private void MachineTranslate(ref string content, ILocalizable localizableObject, LocaleData sourceLocale, LocaleData targetLocale)
        {
            // call extensibility
            long id = -1;
            LocalizableCmsObjectType type = LocalizableCmsObjectType.Content;
            if (localizableObject != null)
            {
                id = localizableObject.Id;
                type = localizableObject.LocalizableType;
            }

            foreach (MachineTranslationStrategy strategy in MachineTranslatorStrategyList)
            {
                try
                {
                    MachineTranslationStrategy.MachineTranslationEventArgs args = new MachineTranslationStrategy.MachineTranslationEventArgs(sourceLocale, targetLocale, type, id, RequestInformation);
                    strategy.Translate(ref content, args);
                }
                catch { }
            }
        }

        /// <summary>
        /// Merges pre-filled target text into the original XLIFF. The translated copy is parsed
        /// into an XPathDocument and handed to the stylesheet as the localizedXliffSource
        /// parameter.
        /// </summary>
        private string ProcessLocalizedSource(string xliff, string localizedXliffSource, ref Stats stats)
        {
            ArgumentList xsltArgsMatch = new ArgumentList();
            // Parsing runs with no XmlResolver, so external DTDs and entities in the translated
            // text are not fetched.
            XPathDocument xpdocx = new XPathDocument(new XmlTextReader(new StringReader(localizedXliffSource)) { XmlResolver = null });
            xsltArgsMatch.AddParam("localizedXliffSource", string.Empty, xpdocx);
            string strXsltFile = GetXsltFilePath(ProcessLocalizedSourceXsltFormat, stats.L10nExportJob.XliffVersion);
            return EkXml.XSLTransform(xliff, strXsltFile, true, false, xsltArgsMatch, false, null, RequestInformation.ApplicationPath, false);
        }
        #endregion

        #region Zip to compress file(s)

        /// <summary>
        /// Increments the shared counter, formats the next archive name, and records it. For
        /// "xlfT_{0:0000}_L.zip" and a counter of 0, it returns "xlfT_0001_L.zip".
        /// </summary>
        private static string GetNextZipFileName(string zipFileNameFormat, ref int zipCount, List<string> zipFileNames)
        {
            zipCount = zipCount + 1;
            string zipFileName = string.Format(zipFileNameFormat, zipCount);
            zipFileNames.Add(zipFileName);
            return zipFileName;
        }

        /// <summary>
        /// Builds the per-language archives. The auxiliary files are first zipped into
        /// externalfiles*.zip. Then, for each target locale, its XLIFF files together with those
        /// auxiliary zips go into one or more archives. File rows are recorded and target rows
        /// linked to their archives, and the auxiliary zips are deleted at the end. A failure for
        /// one locale is counted in errorCount and the next locale is tried.
        /// </summary>
        private void ZipSameLanguagesTogether(int sourceLanguageId, List<LocaleData> targetLocales, string path, string xliffFileNameFormat, long maxZipFileSize, out int errorCount)
        {
            errorCount = 0;
            bool completed = false;
            int language = 0;
            string strLocale = null;
            int total = 0;
            int i = 0;
            LocalizationJobDataSet.LocalizationJobRow zipJob = null;
            List<string> filenames = null;

            try
            {
                long jobId = job != null ? job.JobID : -1;
                bool exportingSourceLanguage = (targetLocales.Count == 1) && targetLocales[0].Id == sourceLanguageId;

                string cancellationMessage = string.Empty;
                // Plug-ins may change the name format and size limit before anything is zipped.
                if (OnBeforeCompressFiles(jobId, sourceLanguageId, targetLocales, path, ref xliffFileNameFormat, ref maxZipFileSize, out cancellationMessage))
                {
                    // Zip up any supplementary files
                    string compressedAuxFileNameFormat = AuxCompressedFileNameFormatWoExt + ".zip";
                    // ZipFiles deletes the non-zip inputs after zipping, so the auxiliary folder's
                    // loose files are removed once archived.
                    string inputDirectory = Path.Combine(path, LocalizationCommon.AuxFilesDirectory);
                    if (Directory.Exists(inputDirectory))
                    {
                        int outXliffCount = 0;
                        Dictionary<string, List<string>> filesPerZip = null;
                        // The auxiliary zip names are kept for deletion in the finally block,
                        // after every locale has included them.
                        filenames = ZipFiles(inputDirectory, new string[] { "*" }, path, compressedAuxFileNameFormat, maxZipFileSize, out outXliffCount, out filesPerZip);
                    }

                    total = targetLocales.Count;
                    // The compress sub-job exists only when there are locales; with none, the loop
                    // body never runs.
                    if (total > 0)
                    {
                        zipJob = jobFactory.CreateSubJobEntry(job, LocalizationJobDataSet.LocalizationJobRow.Types.Compress, job.JobTitle, total);
                        zipJob.StartJob();
                    }

                    foreach (LocaleData targetLocale in targetLocales)
                    {
                        ++i;
                        zipJob.CurrentStep = i;
                        jobFactory.Update(zipJob);

                        language = targetLocale.Id;
                        strLocale = targetLocale.Loc;

                        // The sortable "s" format gives yyyy-MM-ddTHH:mm:ss; removing dashes and
                        // colons leaves yyyyMMddTHHmmss for the archive name.
                        string dateTimeStamp = jobTimestamp.ToString("s"); // ISO 8601 sortable format should exactly match our view of current time
                        dateTimeStamp = dateTimeStamp.Replace("-", string.Empty).Replace(":", string.Empty);
                        // With timestamp T and locale L, the format becomes "xlfT_{0:0000}_L.zip";
                        // the doubled braces survive this first Format call and later take the
                        // archive counter.
                        string zipFileNameFormat = string.Format(ZipFileNameFormat, dateTimeStamp, strLocale);
                        // With the default format, this yields the search pattern "**_L.xlf",
                        // which matches every XLIFF for this locale.
                        string xliffFileNamePattern = string.Format(xliffFileNameFormat, "*", "*", strLocale);
                        string compressedAuxFileNamePattern = string.Format(compressedAuxFileNameFormat, "*");
                        try
                        {
                            int fileCount = 0;
                            Dictionary<string, List<string>> filesPerZip = null;
                            // The auxiliary zips are matched for each locale; ZipFiles keeps .zip
                            // inputs on disk, so they remain available to the next locale.
                            List<string> zipFiles = ZipFiles(path,
                                new string[] { xliffFileNamePattern, compressedAuxFileNamePattern },
                                path,
                                zipFileNameFormat,
                                maxZipFileSize,
                                out fileCount,
                                out filesPerZip);

                            if (zipFiles.Count > 0)
                            {
                                foreach (string zipFileName in zipFiles)
                                {
                                    FileInfo fileInfo = new FileInfo(Path.Combine(path, zipFileName));
                                    // Each archive gets a file row with its size and languages.
                                    // Every XLIFF it holds is then linked to that row by file
                                    // name.
                                    var fileId = jobFactory.CreateFileEntry(zipJob, zipFileName, fileInfo.Length, sourceLanguageId, language).FileID;
                                    if (filesPerZip != null)
                                    {
                                        foreach (string filename in filesPerZip[zipFileName])
                                        {
                                            UpdateTargetEntryWithFileId(jobId, filename, fileId);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // No archive means no XLIFF existed for this language, which is
                                // reported as "up to date".
                                string languageName = "unknown";
                                if (targetLocale != null)
                                {
                                    languageName = targetLocale.CombinedName;
                                }
                                jobFactory.CreateInformationEntry(zipJob, string.Format(GetMessage("msg up to date for lang"), languageName, language), language);
                            }
                        }
                        catch (Exception ex)
                        {
                            // The error entry uses the format with an empty counter, so
                            // "xlfT_{0:0000}_L.zip" becomes "xlfT__L.zip".
                            errorCount++;
                            jobFactory.CreateFileErrorEntry(zipJob, string.Format(zipFileNameFormat, string.Empty), ex.Message);
                        }
                    }

                    if (zipJob != null)
                    {
                        if (0 == errorCount)
                        {
                            zipJob.CompleteJob();
                        }
                        else
                        {
                            zipJob.CompleteJobWithErrors();
                        }
                        jobFactory.Update(zipJob);
                    }
                    completed = true;
                }
                else
                {
                    if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                    {
                        jobFactory.CreateInformationEntry(job, cancellationMessage, sourceLanguageId);
                    }
                }
            }
            catch (DBConcurrencyException)
            {
                // If an exception occurs here, a task done event likely canceled the job
                // while we were working on it.
                completed = true;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            finally
            {
                // The compress sub-job is cancelled when the work did not complete, including a
                // plug-in cancellation that left no sub-job.
                if (!completed && zipJob != null)
                {
                    zipJob.CancelJob();
                    jobFactory.Update(zipJob);
                }
                zipJob = null;
                // Deletes the auxiliary zips; failures to delete are ignored.
                if (filenames != null)
                {
                    // remove unzipped files
                    foreach (string filename in filenames)
                    {
                        try
                        {
                            File.Delete(Path.Combine(path, filename));
                        }
                        catch { }
                    }
                }

                // execute plug-in event
                OnAfterCompressFiles(job.JobID);
            }
        }

        #region Zip files

        /// <summary>
        /// Zip the files, split into multiple zip files if anyone zip file
        /// greater than the maxZipFileSize. In the case the orginal file size 
        /// is greater than maxZipFileSize (80% of maxZipFileSize), that file
        /// will be copied to the destination directory instead of zip. The 
        /// file search is only in the specified path not recursive
        /// </summary>
        /// <param name="path">The path of directory to search files.</param>
        /// <param name="fileNamePatterns">The array filename endings.</param>
        /// <param name="zipFilePath">The path of zip directory.</param>
        /// <param name="zipFileNameFormat">The zip file name format.</param>
        /// <param name="maxZipFileSize">The maximum zip file size, if the value is smaller or equal to 0, maximum number will treat as max value of long.</param>
        /// <param name="fileCount">Out param, the number of files get zipped, 0 if doesn't find any files in the path.</param>
        /// <returns>The list of zip file names created.</returns>
        private List<string> ZipFiles(string path, string[] fileNamePatterns, string zipFilePath, string zipFileNameFormat, long maxZipFileSize, out int fileCount, out Dictionary<string, List<string>> filesPerZip)
        {
            // Returns the archive names in creation order. fileCount and filesPerZip start out
            // empty, so a cancelled or file-less call reports nothing.
            fileCount = 0;
            filesPerZip = new Dictionary<string, List<string>>();
            int zipCount = 0;
            string zipFileName = string.Empty;
            ZipOutputStream zipStream = null;
            List<string> zipFileNames = new List<string>();
            List<string> filesZipped = new List<string>();

            try
            {
                // setup zip stream to add file into zip
                if (maxZipFileSize <= 0)
                {
                    // A limit of zero or less means no limit.
                    maxZipFileSize = long.MaxValue;
                }
                Crc32 objCrc = new Crc32();
                string cancellationMessage = string.Empty;
                // A plug-in cancellation skips zipping, logs its message on the job, and returns
                // an empty list.
                if (OnBeforeZipFiles(path, ref fileNamePatterns, ref zipFilePath, ref zipFileNameFormat, ref maxZipFileSize, out cancellationMessage))
                {
                    // now zip every files in the destination directory
                    foreach (string fileNamePattern in fileNamePatterns)
                    {
                        // The search covers only the top level of path; each pattern is searched
                        // separately, so a file matching two patterns is processed twice.
                        string[] filenames = Directory.GetFiles(path, fileNamePattern);
                        foreach (string filename in filenames)
                        {
                            FileInfo info = new FileInfo(filename);
                            long fileSize = info.Length;
                            string fileExTension = info.Extension;
                            // Files are stored at level 6, but zip inputs use level 0 because they
                            // are already compressed.
                            int compressionLevel = 6;

                            // zip file or copy over if we have a zip file bigger than 80% of max zip size
                            bool copyZip = false;
                            if (ZipFileNameExt == fileExTension)
                            {
                                compressionLevel = 0;
                                // A zip input larger than 80% of the limit is copied as its own
                                // archive under the next name. With a 10,000,000-byte limit, an
                                // aux zip of 9,000,000 bytes exceeds 8,000,000 and is copied.
                                if (fileSize > maxZipFileSize * .8)
                                {
                                    zipFileName = GetNextZipFileName(zipFileNameFormat, ref zipCount, zipFileNames);
                                    CopyFile(filename, zipFilePath, zipFileName, CopyExistingFileBehavior.CreateUniqueName);
                                    copyZip = true;
                                }
                            }
                            if (!copyZip)
                            {
                                // Starts a new archive when the open stream's length plus this
                                // file's raw size would pass the limit. With a 1,000,000-byte
                                // limit, a 900,000-byte stream and a 200,000-byte file add up to
                                // 1,100,000, so the stream is closed and the next name is used.
                                if (zipStream != null)
                                {
                                    // if after adding this file the stream get bigger than maximum size, then close it and create a new one
                                    if (zipStream.Length + fileSize > maxZipFileSize)
                                    {
                                        zipStream.Finish();
                                        zipStream.Close();
                                        zipStream = null;
                                    }
                                }
                                if (zipStream == null)
                                {
                                    zipFileName = GetNextZipFileName(zipFileNameFormat, ref zipCount, zipFileNames);
                                    zipStream = new ZipOutputStream(File.Create(Path.Combine(zipFilePath, zipFileName)));
                                }
                                try
                                {
                                    // A failure to set the level is ignored, and the stream keeps
                                    // its previous level.
                                    zipStream.SetLevel(compressionLevel);
                                }
                                catch { }
                                ZipFile(filename, zipStream, objCrc);
                            }
                            // Copied archives count as zipped files too, and they are recorded
                            // under the name they were copied to.
                            fileCount += 1;
                            filesZipped.Add(filename);

                            // remember file to zip association
                            if (!filesPerZip.ContainsKey(zipFileName))
                            {
                                List<string> fileList = new List<string>();
                                filesPerZip.Add(zipFileName, fileList);
                            }
                            // The map is keyed by the current archive name, which
                            // ZipSameLanguagesTogether uses to link target rows.
                            filesPerZip[zipFileName].Add(filename);
                        }
                    }
                }
                else
                {
                    if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                    {
                        jobFactory.CreateInformationEntry(job, cancellationMessage, RequestInformation.ContentLanguage);
                    }
                }
            }
            finally
            {
                // The open archive is finished before plug-ins are notified, even when an
                // exception is leaving.
                if (zipStream != null)
                {
                    zipStream.Finish();
                    zipStream.Close();
                    zipStream = null;
                }

                // execute plug-in event
                OnAfterZipFiles(filesZipped, zipFileNames, filesPerZip);
            }

            // Inputs are deleted only after every archive is closed. Files ending in
            // ZipFileNameExt are kept because later calls may include them again.
            foreach (string filename in filesZipped)
            {
                try
                {
                    if (Path.GetExtension(filename) != ZipFileNameExt)
                    {
                        File.Delete(filename);
                    }
                }
                catch { }
            }

            return zipFileNames;
        }

        /// <summary>
        /// Zip a file into a stream with CRC
        /// </summary>
        /// <param name="fileName">File path will be added into zip file.</param>
        /// <param name="zipStream">Zip stream to add file to.</param>
        /// <param name="objCrc">CRC.</param>
        private void ZipFile(string fileName, ZipOutputStream zipStream, Crc32 objCrc)
        {
            // Adds one file to the open archive under its bare file name, dated with the job
            // timestamp and with its CRC computed here.
            FileStream myFile = null;

            try
            {
                myFile = File.OpenRead(fileName);
                fileName = Path.GetFileName(myFile.Name);
                // The whole file is read into memory at once and the handle is closed before the
                // entry is written.
                byte[] myBuffer = new byte[myFile.Length];
                // Only when this single Read returns the full length is an entry written;
                // otherwise the file adds nothing to the archive.
                int bytesRead = myFile.Read(myBuffer, 0, myBuffer.Length);
                myFile.Close();
                myFile = null;

                // Make sure we read all
                if (bytesRead == myBuffer.Length)
                {
                    ZipEntry entry = new ZipEntry(fileName);

                    // Every entry of an export carries the same job timestamp instead of the
                    // file's own time.
                    entry.DateTime = jobTimestamp;

                    entry.Size = bytesRead;

                    // Setup the entry data as required.
                    // Crc and size are handled by the library for seakable streams
                    // supporting seeking.
                    {
                        // One Crc32 object serves all files of a ZipFiles call, so it is reset
                        // before each file.
                        objCrc.Reset();
                        objCrc.Update(myBuffer);
                        entry.Crc = objCrc.Value;
                    }

                    zipStream.PutNextEntry(entry);
                    zipStream.Write(myBuffer, 0, myBuffer.Length);
                }
            }
            finally
            {
                if (myFile != null)
                {
                    myFile.Close();
                }
            }
        }

        /// <summary>
        /// After zipping, set xliff attribute to fileId.
        /// </summary>
        /// <param name="jobId"></param>
        /// <param name="fileName"></param>
        /// <param name="fileId"></param>
        private void UpdateTargetEntryWithFileId(long jobId, string fileName, long fileId)
        {
            // Only the bare file name is sent; the stored procedure matches the target row by job
            // id and file name and stores the archive's file id.
            fileName = Path.GetFileName(fileName);
            using (var con = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var cmd = con.CreateCommand())
                {
                    cmd.Parameters.Clear();
                    // jobID
                    cmd.Parameters.AddWithValue("@JobId", jobId);
                    // filename
                    cmd.Parameters.AddWithValue("@FileName", fileName);
                    // fileId
                    cmd.Parameters.AddWithValue("@FileId", fileId);

                    cmd.CommandText = "l10n_LocalizationTargetTable_UpdateTargetEntryWithFileId";
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    con.Open();
                    cmd.ExecuteNonQuery();
                }
            }
        }
        #endregion

        #endregion
    }
}

/*
 * Imports translated XLIFF files back into the CMS as a background job. Loose .xlf and .xml files
 * and zip archives are picked up from the localization folder, the archives are unpacked into a
 * temp folder, and each XLIFF file is validated, merged with its stored skeleton by an XSLT
 * transform, and written back to its localizable object. StartImportTranslation creates the job
 * row and runs ImportTranslation on a worker thread; ImportTranslation calls Initialize, then
 * UnzipFilesForImport, then ImportXliffFile once per file. Each stage is wrapped by hooks that
 * call the registered LocalizationStrategy objects, which may cancel a step, report an error, edit
 * the file list or rewrite merged content. Progress, per-file errors and final job state are saved
 * through the shared job factory after each step.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Web;
using System.Xml;
using System.Xml.XPath;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using static Jallavik.Cms.LocalizationJobDataSet;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Xslt;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Extensibility;
using static Jallavik.Cms.Extensibility.LocalizationStrategy;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// The paths, validator, resolver and skeleton parser below are set by Initialize and must
    /// exist before ImportXliffFile runs; ImportTranslation calls Initialize itself, but a caller
    /// using ImportXliffFile directly must call it first.
    /// </summary>
    internal class LocalizationImport : LocalizationCommon
    {
        #region Delegates

        #region LocalizationImportStrategyEventHandlers

        /// <summary>
        /// Calls OnBeforeImport on each strategy in list order, all sharing one args object, so
        /// flags set by one strategy are visible to the next. Exceptions thrown by a strategy are
        /// swallowed so it cannot stop the others. A strategy reports a hard failure by setting
        /// ExceptionMessage, which is thrown here only after all strategies have run and takes
        /// precedence over cancellation. Returns false, with the message, when a strategy
        /// cancelled.
        /// </summary>
        protected bool OnBeforeImport(long jobId, string xliffUrl, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            CancellableLocalizationEventArgs eventArgs = new CancellableLocalizationEventArgs(jobId, this.RequestInformation);
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    strategy.OnBeforeImport(xliffUrl, eventArgs);
                }
                catch
                { }
            }

            if (!string.IsNullOrEmpty(eventArgs.ExceptionMessage))
                throw new Exception(eventArgs.ExceptionMessage);

            if (eventArgs.IsCancelled)
            {
                cancellationMessage = eventArgs.CancellationMessage;
                Log.WriteInfo("OnBeforeImport cancelled: " + eventArgs.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Lets strategies veto the extraction of one zip entry by name; false makes UnzipFiles
        /// skip that entry. Unlike the other before-hooks, ExceptionMessage is not checked here, so
        /// only IsCancelled has any effect.
        /// </summary>
        protected bool OnGetUnzippedFile(long jobId, string fileNameAndPath)
        {
            CancellableLocalizationEventArgs eventArgs = new CancellableLocalizationEventArgs(jobId, this.RequestInformation);
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    strategy.OnGetUnzippedFile(fileNameAndPath, eventArgs);
                }
                catch
                { }
            }

            if (eventArgs.IsCancelled)
            {
                Log.WriteInfo("OnGetUnzippedFile cancelled: " + eventArgs.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Hands the live list to each strategy, so strategies can add, remove or reorder the files
        /// ImportTranslation processes. Each strategy gets fresh args, and its exceptions are
        /// swallowed.
        /// </summary>
        protected void OnGetImportList(long jobId, List<string> fileNames)
        {
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    LocalizationEventArgs eventArgs = new LocalizationEventArgs(jobId, this.RequestInformation);
                    strategy.OnGetImportList(fileNames, eventArgs);
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Uses the same pattern as OnBeforeImport. A cancellation here only skips the schema check
        /// and the translation check in ImportXliffFile; the merge still goes ahead.
        /// </summary>
        protected bool OnBeforeValidateXliff(long jobId, string xliffFilePath, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            CancellableLocalizationEventArgs eventArgs = new CancellableLocalizationEventArgs(jobId, this.RequestInformation);
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    strategy.OnBeforeValidateXliff(xliffFilePath, eventArgs);
                }
                catch
                { }
            }

            if (!string.IsNullOrEmpty(eventArgs.ExceptionMessage))
                throw new Exception(eventArgs.ExceptionMessage);

            if (eventArgs.IsCancelled)
            {
                cancellationMessage = eventArgs.CancellationMessage;
                Log.WriteInfo("OnBeforeValidateXliff cancelled: " + eventArgs.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// The args and resolver passed here are the same objects the transform then uses, so a
        /// strategy can adjust them before the merge. Cancelling leaves the merged content empty,
        /// which makes ImportXliffFile fail the file unless OnAfterMergeXliff supplies content.
        /// </summary>
        protected bool OnBeforeMergeXliff(long jobId, string xliffFilePath, string mergeXsltFilePath, ArgumentList args, XmlUrlResolver skeletonResolver, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            CancellableLocalizationEventArgs eventArgs = new CancellableLocalizationEventArgs(jobId, this.RequestInformation);
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    strategy.OnBeforeMergeXliff(xliffFilePath, mergeXsltFilePath, args, skeletonResolver, eventArgs);
                }
                catch
                { }
            }

            if (!string.IsNullOrEmpty(eventArgs.ExceptionMessage))
                throw new Exception(eventArgs.ExceptionMessage);

            if (eventArgs.IsCancelled)
            {
                cancellationMessage = eventArgs.CancellationMessage;
                Log.WriteInfo("OnBeforeMergeXliff cancelled: " + eventArgs.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Each strategy receives the merged content by ref and may replace it, and the next
        /// strategy sees that replacement. This hook is called from a finally block, so it also
        /// runs after a failed transform, with the content still empty.
        /// </summary>
        protected void OnAfterMergeXliff(long jobId, string fileName, ref string translatedContent)
        {
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    LocalizationEventArgs eventArgs = new LocalizationEventArgs(jobId, this.RequestInformation);
                    strategy.OnAfterMergeXliff(fileName, ref translatedContent, eventArgs);
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Unlike the other before-hooks, this one passes a cancellation message back even when no
        /// strategy cancelled, so a strategy can attach an information note to the job while
        /// letting the update proceed. Returning false makes ImportXliffFile skip writing the
        /// skeleton and target rows, the object data and the translated mark for this file.
        /// </summary>
        protected bool OnBeforeUpdate(long jobId, string fileName, string skeletonFileName, LocalizableCmsObjectType objectType, long objectId, int translatedLanguageID, int originalLanguageID, DateTime dateModified, out string cancellationMessage)
        {
            cancellationMessage = string.Empty;

            CancellableLocalizationEventArgs eventArgs = new CancellableLocalizationEventArgs(jobId, objectType, objectId, this.RequestInformation);
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    strategy.OnBeforeUpdate(fileName, skeletonFileName, translatedLanguageID, originalLanguageID, dateModified, eventArgs);
                }
                catch
                { }
            }

            if (!string.IsNullOrEmpty(eventArgs.ExceptionMessage))
                throw new Exception(eventArgs.ExceptionMessage);

            if (!string.IsNullOrEmpty(eventArgs.CancellationMessage))
                cancellationMessage = eventArgs.CancellationMessage;

            if (eventArgs.IsCancelled)
            {
                Log.WriteInfo("OnBeforeUpdate cancelled: " + eventArgs.CancellationMessage);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Called from a finally block in ImportXliffFile, so it runs whether the update succeeded,
        /// threw or was cancelled.
        /// </summary>
        protected void OnAfterUpdate(long jobId, string fileName, string skeletonFileName, LocalizableCmsObjectType objectType, long objectId, int translatedLanguageID, int originalLanguageID, DateTime dateModified)
        {
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    LocalizationEventArgs eventArgs = new LocalizationEventArgs(jobId, objectType, objectId, this.RequestInformation);
                    strategy.OnAfterUpdate(fileName, skeletonFileName, translatedLanguageID, originalLanguageID, dateModified, eventArgs);
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Called from the outermost finally of ImportXliffFile with the file's path after it was
        /// moved, either to the archive folder or to the error folder. The path is empty when the
        /// file had to be deleted.
        /// </summary>
        protected void OnAfterValidateXliff(long jobId, string xliffFilePath)
        {
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    LocalizationEventArgs eventArgs = new LocalizationEventArgs(jobId, this.RequestInformation);
                    strategy.OnAfterValidateXliff(xliffFilePath, eventArgs);
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Called from ImportTranslation's finally block, so strategies hear that the import ended
        /// even after a cancellation or a failure.
        /// </summary>
        protected void OnAfterImport(long jobId)
        {
            foreach (LocalizationStrategy strategy in this.StrategyList)
            {
                try
                {
                    LocalizationEventArgs eventArgs = new LocalizationEventArgs(jobId, this.RequestInformation);
                    strategy.OnAfterImport(eventArgs);
                }
                catch
                { }
            }
        }
        #endregion LocalizationImportStrategyEventHandlers

        #endregion Delegates

        #region State

        /// <summary>
        /// Physical folder mapped from localizationUrl; the import scans its top level for new zip
        /// and XLIFF files.
        /// </summary>
        private string localizationPath = String.Empty;
        /// <summary>
        /// Subfolder of localizationPath where each zip is extracted into its own folder. A file
        /// whose path contains this value is treated as coming from an archive.
        /// </summary>
        private string localizationImportTempPath = String.Empty;
        /// <summary>
        /// Folder under xliffPath where files that fail to import are moved.
        /// </summary>
        private string errorPath = String.Empty;
        /// <summary>
        /// localizationPath plus a trailing backslash. SkeletonResolver strips this prefix to get a
        /// skeleton file name, and it is also given to the merge XSLT as the path parameter.
        /// </summary>
        private string skeletonPath = String.Empty;
        /// <summary>
        /// Created on the first validation and reused for later files; schemas are added to it only
        /// when it is created.
        /// </summary>
        private XmlDocument xliffValidator;
        /// <summary>
        /// Given to every XSLT transform so that skeleton references under skeletonPath are read
        /// from the job database instead of from disk.
        /// </summary>
        private SkeletonResolver sklResolver;
        #endregion

        /// <summary>
        /// Parses the header of merged content; its AuxFilesPath is reset to each XLIFF file's
        /// folder before use.
        /// </summary>
        private XliffSkeleton skeleton;

        #region Format strings
        /// <summary>
        /// The {0} takes the version read from the XLIFF root, e.g. version 1.2 gives
        /// mergeXliff1.2.xslt, so each supported version needs its own file next to
        /// GetXsltFilePath's lookup.
        /// </summary>
        private const string XliffToSklXsltFileNameFormat = "mergeXliff{0}.xslt";
        private const string XliffSchemaFileNameFormat = "importXliff{0}.xsd";
        /// <summary>
        /// This name has no placeholder, so the same extension schema is used for every XLIFF
        /// version.
        /// </summary>
        private const string JallavikXliffSchemaFileNameFormat = "ektronxliff.xsd";
        private const string CopySourceToTargetFileNameFormat = "copySourceToTarget{0}.xslt";
        #endregion

        #region Construction
        /// <summary>
        /// Only forwards the request information and server object to the base class; no paths
        /// exist until Initialize runs.
        /// </summary>
        public LocalizationImport(EkRequestInformation reqInfo, HttpServerUtility currentServer)
            : base(reqInfo, currentServer)
        {
        }
        #endregion

        #region Public

        /// <summary>
        /// Creates a top-level job row with two steps, matching CurrentStep 1 (unzip) and 2 (merge)
        /// in ImportTranslation, then returns at once while the import runs on another thread. The
        /// returned ID lets callers poll progress and is 0 when no job row was created. Ensure
        /// throws first when the Localization feature is not licensed.
        /// </summary>
        public long StartImportTranslation()
        {
            Ensure(ref jobFactory);
            job = jobFactory.CreateJobEntry(LocalizationJobRow.Types.ImportTranslation, String.Empty, 2);

            // A background thread does not keep the process alive, so an import in progress ends
            // if the application shuts down.
            Thread importThread = new Thread(new ParameterizedThreadStart(ImportTranslationThreaded));
            importThread.IsBackground = true;
            HttpContext context = HttpContext.Current;
            // Reading Count touches the form, query string and server variable collections so they
            // are filled from the request on this thread before the context is handed to the
            // worker; the values themselves are discarded.
            int tmp = context.Request.Form.Count;
            tmp = context.Request.QueryString.Count;
            tmp = context.Request.ServerVariables.Count;
            // The context goes in as thread state because HttpContext.Current is not set on a
            // newly started thread.
            importThread.Start(context);

            return (job == null ? 0 : job.JobID);
        }

        /// <summary>
        /// Static, so only one import runs at a time across all instances in the process; a second
        /// import waits for the first to finish.
        /// </summary>
        private static object lockObject = new object();
        private void ImportTranslationThreaded(object state)
        {
            try
            {
                lock (lockObject)
                {
                    // Restores the originating request context on the worker thread so code that
                    // reads HttpContext.Current still finds a request.
                    HttpContext.Current = (HttpContext) state;
                    ImportTranslation();
                }
            }
            catch (Exception e)
            {
                // Failures are only written to the event log and not rethrown, because an
                // unhandled exception on a worker thread would end the process; the job row's
                // state has already been handled inside ImportTranslation.
                try
                {
                    EkException.WriteToEventLog(e.Message, EventLogEntryType.Error);
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Builds the job factory, the folder paths, the skeleton resolver and the XliffSkeleton
        /// parser, and adds skeletonPath as the XSLT path parameter. An empty auxFilesPath falls
        /// back to localizationPath.
        /// </summary>
        public void Initialize(string auxFilesPath)
        {
            Ensure(ref jobFactory);
            InitLocalizationData(MergedDirectory);
            localizationPath = MapPath(localizationUrl);
            localizationImportTempPath = Path.Combine(localizationPath, ImportTempDirectory);
            errorPath = EkFunctions.QualifyURL(xliffPath, ErrorDirectory);
            // The trailing backslash is the prefix SkeletonResolver strips from resolved URIs and
            // the prefix removed from transform error messages.
            skeletonPath = localizationPath + "\\";
            sklResolver = new SkeletonResolver(jobFactory, skeletonPath);
            if (string.IsNullOrEmpty(auxFilesPath))
                auxFilesPath = localizationPath;
            skeleton = new XliffSkeleton(RequestInformation, xliffPath, auxFilesPath);

            xsltArgs.AddParam("path", string.Empty, skeletonPath);
        }

        /// <summary>
        /// Runs the whole import under the job row created by StartImportTranslation. Step 1 unzips
        /// archives into the temp folder. Step 2 imports every XLIFF file found, each as one step
        /// of a MergeXliff sub-job; a failing file is counted in stats and does not stop the loop.
        /// The job ends complete, complete with errors, or cancelled when an exception escapes.
        /// </summary>
        protected void ImportTranslation()
        {
            bool successfulJob = false;
            // Stats is a struct passed by ref to ImportXliffFile, so the error count adds up here;
            // assigning its only field makes the local definitely assigned.
            Stats stats;
            stats.ErrorCount = 0;

            // -1 stands for no job when the strategy hooks are called.
            long jobID = (job != null) ? job.JobID : -1;

            LocalizationJobRow importJob = null;
            try
            {
                Initialize(string.Empty);

                string cancellationMessage = string.Empty;
                // A cancelled import returns from inside the try, so the finally below still marks
                // the job row cancelled and calls OnAfterImport.
                if (!OnBeforeImport(jobID, xliffUrl, out cancellationMessage))
                {
                    if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                        jobFactory.CreateInformationEntry(job, cancellationMessage, RequestInformation.ContentLanguage);
                    return;
                }

                int userLang = RequestInformation.ContentLanguage;
                List<string> xliffFiles = new List<string>();
                // Start by working with the zipped files
                string[] zipFiles = Directory.GetFiles(localizationPath, "*.zip", SearchOption.TopDirectoryOnly);
                int zipFileCount = zipFiles.Length;
                // See if there are any individual files in the import directory as well.
                string[] xlfFiles = Directory.GetFiles(localizationPath, "*.xlf", SearchOption.TopDirectoryOnly);
                // Loose XLIFF files at the top level go straight into the list and are imported
                // from where they lie; they only count toward the title here.
                xliffFiles.AddRange(xlfFiles);
                string[] xmlFiles = Directory.GetFiles(localizationPath, "*.xml", SearchOption.TopDirectoryOnly);
                xliffFiles.AddRange(xmlFiles);
                int xliffFileCount = xliffFiles.Count;
                string jobTitle = null;
                // Example: a single file a.zip gives the title a.zip; two zips and three loose
                // files pass 2 and 3 to the "msg zip xliff files" format; no files at all gives
                // the no-files message.
                if ((zipFileCount + xliffFileCount) == 0)
                {
                    jobTitle = GetMessage("msg no files found");
                }
                else if (1 == (zipFileCount + xliffFileCount))
                {
                    string fileName = null;
                    if (zipFileCount > 0)
                    {
                        fileName = zipFiles[0];
                    }
                    else
                    {
                        fileName = xliffFiles[0];
                    }
                    jobTitle = Path.GetFileName(fileName);
                }
                else
                {
                    jobTitle = string.Format(GetMessage("msg zip xliff files"), zipFileCount, xliffFileCount);
                }

                // A title longer than the column's MaxLength is cut to it, e.g. a 60-character
                // title with MaxLength 50 keeps its first 50 characters, since the DataTable
                // rejects longer strings.
                int titleLen = jobFactory.JobDataTable.JobTitleColumn.MaxLength;
                if (jobTitle.Length > titleLen)
                    job.JobTitle = jobTitle.Substring(0, titleLen);
                else
                    job.JobTitle = jobTitle;
                job.Directory = subdirectoryName;

                // StartTime is assigned after StartJob, so jobTimestamp is the stored start time
                // whatever StartJob sets.
                job.StartJob();
                job.StartTime = jobTimestamp;
                job.CurrentStep = 1;
                jobFactory.Update(job);

                int zipFileErrorCount = 0;
                // Extracts each top-level zip into its own folder under localizationImportTempPath
                // and deletes each archive that extracted without error; failed archives are
                // counted in zipFileErrorCount and affect the final job state.
                UnzipFilesForImport(localizationPath, xliffPath, out zipFileErrorCount);

                job.CurrentStep = 2;
                jobFactory.Update(job);
                try
                {
                    // Add all the xliff files to the list
                    xlfFiles = Directory.GetFiles(localizationImportTempPath, "*.xlf", SearchOption.AllDirectories);
                    // Extracted files are appended after the loose top-level files found earlier,
                    // and AllDirectories reaches every per-archive subfolder.
                    xliffFiles.AddRange(xlfFiles);
                    xmlFiles = Directory.GetFiles(localizationImportTempPath, "*.xml", SearchOption.AllDirectories);
                    xliffFiles.AddRange(xmlFiles);

                    // Allow strategies to add/insert file names to the list.
                    OnGetImportList(jobID, xliffFiles);

                    // The count is read again because strategies may have changed the list.
                    xliffFileCount = xliffFiles.Count;
                    // The MergeXliff sub-job is created only when there is at least one file; with
                    // none, the loop does not run and importJob stays null.
                    if (xliffFileCount > 0)
                    {
                        jobTitle = string.Format("({0})", xliffFileCount);
                        importJob = 
                            jobFactory.CreateSubJobEntry(
                                job,
                                LocalizationJobRow.Types.MergeXliff,
                                jobTitle,
                                xliffFileCount
                            );
                    }

                    // Now process all the xliff files in the list
                    for (int i = 0; i < xliffFileCount; i++)
                    {
                        // The step is saved before each file, so progress shows, for example, 3 of
                        // 5 while the third file is being merged.
                        importJob.CurrentStep = i + 1;
                        jobFactory.Update(importJob);
                        ImportXliffFile(jobID, importJob, xliffFiles[i], ref stats);
                    }

                    if (importJob != null)
                    {
                        if (stats.ErrorCount == 0)
                            importJob.CompleteJob();
                        else
                            importJob.CompleteJobWithErrors();
                        jobFactory.Update(importJob);
                    }

                    // Zip and merge errors are added together, e.g. one failed archive and no
                    // failed files still ends the job as complete with errors.
                    if (stats.ErrorCount + zipFileErrorCount == 0)
                        job.CompleteJob();
                    else
                        job.CompleteJobWithErrors();
                    jobFactory.Update(job);
                    successfulJob = true;
                }
                catch (Exception ex)
                {
                    EkException.ThrowException(ex);
                }
                finally
                {
                    // Puts back the content language read at the start, so a value left by the
                    // file imports does not outlast the import.
                    RequestInformation.ContentLanguage = userLang;
                }
            }
            catch (DBConcurrencyException)
            {
                // A concurrency conflict counts as success, so the finally block cancels neither
                // the job nor its sub-job.
                successfulJob = true;
            }
            catch (Exception ex)
            {
                // Other failures attach the exception to the job as an information entry and
                // cancel the job before the exception is passed to EkException.ThrowException.
                if (job != null)
                {
                    jobFactory.CreateInformationEntry(job, ex, RequestInformation.ContentLanguage);
                    job.CancelJob();
                    jobFactory.Update(job);
                }
                EkException.ThrowException(ex);
            }
            finally
            {
                // Runs on every exit, including the early return on cancellation; any row not
                // finished successfully is marked cancelled before strategies get OnAfterImport.
                if (!successfulJob && importJob != null)
                {
                    importJob.CancelJob();
                    jobFactory.Update(importJob);
                }
                importJob = null;

                if (!successfulJob && job != null)
                {
                    job.CancelJob();
                    jobFactory.Update(job);
                }
                OnAfterImport(jobID);
            }
        }

        /// <summary>
        /// Passes false for copyFileInsteadOfMove, so the file of a DMS asset is moved rather than
        /// copied.
        /// </summary>
        public void ImportXliffFile(long jobId, LocalizationJobRow job, string xliffFilePath, ref Stats stats)
        {
            ImportXliffFile(jobId, job, xliffFilePath, ref stats, false);
        }
        #endregion

        #region Implmentation

        /// <summary>
        /// Imports one XLIFF file: optional validation, XSLT merge into skeleton form, header
        /// parsing and language checks, then the skeleton and target rows, the object data and the
        /// translated mark. Any exception increments stats, is recorded on the job, and the file is
        /// moved to the error folder. On success the file is moved to xliffPath, and an emptied
        /// archive folder is removed.
        /// </summary>
        internal void ImportXliffFile(long jobId, LocalizationJobRow job, string xliffFilePath, ref Stats stats, bool copyFileInsteadOfMove)
        {
            // Filled by AddToJob through ref parameters so the catch block can mark the rows it
            // created as failed.
            LocalizationSkeletonRow objSkl = null;
            LocalizationTargetDataTable targetTable = null;
            string xliffFileName = System.IO.Path.GetFileName(xliffFilePath);
            try
            {
                string cancellationMessage = string.Empty;
                string xliffVersion = string.Empty;
                // When strategies cancel validation, the schema and translation checks are skipped
                // but the file is still merged.
                if (OnBeforeValidateXliff(jobId, xliffFilePath, out cancellationMessage))
                {
                    xliffVersion = ReadXliffVersion(xliffFilePath);
                    ValidateXliff(jobId, xliffVersion, xliffFilePath);
                }
                else if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                    jobFactory.CreateInformationEntry(job, cancellationMessage, RequestInformation.ContentLanguage);

                // The version is read here when validation was skipped. A file with no xliff root,
                // or no version attribute, yields an empty or null version, which string
                // formatting turns into an empty part of the XSLT file name.
                if (string.IsNullOrEmpty(xliffVersion))
                    xliffVersion = ReadXliffVersion(xliffFilePath);
                
                // Example: version 1.2 selects mergeXliff1.2.xslt.
                string xsltPath = GetXsltFilePath(XliffToSklXsltFileNameFormat, xliffVersion);
                string translatedContent = string.Empty;
                
                    LocalizableCmsObjectType objectType = LocalizableCmsObjectType.Unknown;
                    string origSklFileName;
                    int origLangId;
                    int translatedLangId;

                    LocalizationSkeletonRow origSkl;

                    ILocalizable localizable;
                    long objectId;
                    DateTime dateModified;

                    try
                    {
                        // The transform runs only when no strategy cancels; otherwise
                        // translatedContent stays empty and the check after the merge fails the
                        // file.
                        if (OnBeforeMergeXliff(jobId, xliffFilePath, xsltPath, xsltArgs, sklResolver, out cancellationMessage))
                        {
                            translatedContent = EkXml.XSLTransform(
                                xliffFilePath,
                                xsltPath,
                                true,
                                true,
                                xsltArgs,
                                false,
                                sklResolver,
                                RequestInformation.ApplicationPath,
                                false);
                        }
                        else if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                            jobFactory.CreateInformationEntry(job, cancellationMessage, RequestInformation.ContentLanguage);
                    }
                    catch (Exception xsltEx)
                    {
                        // Example: a message "Transform failed. See InnerException for details."
                        // with inner message "Bad node" becomes "Transform failed. Bad node", and
                        // the inner exception's own inner exception becomes the new inner
                        // exception.
                        Exception innerEx = xsltEx.InnerException;
                        string exDescr = xsltEx.Message;
                        int locToReplace = 0;

                        // Cut off the xslt exception message at "See InnerException"
                        locToReplace = exDescr.IndexOf("See InnerException");
                        if (locToReplace >= 0)
                        {
                            exDescr = exDescr.Substring(0, locToReplace);
                            if (innerEx != null)
                            {
                                exDescr += innerEx.Message;
                                innerEx = innerEx.InnerException;
                            }
                        }
                        // When there is a directory not found exception, the xslt exception message doesn't get the
                        // message from the inner exception, so get it from the DirectoryNotFoundException.
                        else if (innerEx != null && innerEx is DirectoryNotFoundException)
                        {
                            exDescr = innerEx.Message;
                            innerEx = innerEx.InnerException;
                        }

						// Remove the local localization path from the message
						exDescr = exDescr.Replace(localizationPath + "\\", string.Empty);

						// By this point the localization folder prefix has been removed from the
						// message, e.g. with localizationPath C:\loc the text C:\loc\a.skl becomes
						// a.skl.
						throw new Exception(exDescr, innerEx);
                    }
                    finally
                    {
                        OnAfterMergeXliff(jobId, xliffFilePath, ref translatedContent);
                    }

                    // Empty or whitespace content means the merge was cancelled or produced
                    // nothing, and the file is treated as failed.
                    if (translatedContent == null || translatedContent.Trim().Length == 0)
                        throw new Exception(GetMessage("msg failed to extract from xliff"));
                    

                    // Points the skeleton's auxiliary file lookup at the folder that holds this
                    // XLIFF file.
                    skeleton.AuxFilesPath = System.IO.Path.GetDirectoryName(xliffFilePath);
                    skeleton.DeserializeHeader(translatedContent);

                    // These header values drive the rest of the import. A missing original file
                    // name, no stored skeleton for it, a zero language ID, or equal source and
                    // target languages each fail the file.
                    objectType = skeleton.TranslatableType;
                    origSklFileName = skeleton.OriginalFile;
                    origLangId = skeleton.SourceLanguageID;
                    translatedLangId = skeleton.TargetLanguageID;
                    if (origSklFileName == string.Empty)
                        throw new Exception("Failed to determine original skeleton file from the XLIFF file.");

                    origSkl = jobFactory.GetSkeletonByFileName(origSklFileName);
                    if( (null == origSkl)
						|| (origSkl.IsSkeletonNull()) )
                        throw new Exception(string.Format("Original skeleton file not found: {0}", origSklFileName));

                    if (origLangId == 0)
                        throw new Exception("Failed to determine original language from the XLIFF file.");

                    if (translatedLangId == 0)
                        throw new Exception("Failed to determine translated language from the XLIFF file.");

                    if (translatedLangId == origLangId)
                        throw new Exception(string.Format("Failed because the original language is the same as the translated language in the XLIFF file. Language ID: {0}", translatedLangId));

                    // The object is created with ID -1 for the target language and then filled
                    // from the parsed skeleton; Id and DateModified are read only after that.
                    localizable = LocalizableFactory.Create(RequestInformation, objectType, -1, translatedLangId);
                    localizable.DeserializeXliffSkeleton(skeleton);
                    objectId = localizable.Id;
                    dateModified = localizable.DateModified;

                    // An object with no modified date falls back to the job timestamp.
                    if (dateModified == DateTime.MinValue)
                        dateModified = jobTimestamp;

                    // Only DMS assets use the copy flag.
                    if (localizable.LocalizableType == LocalizableCmsObjectType.DmsAsset && copyFileInsteadOfMove)
                        ((ILocalizableDmsAsset)localizable).CopyFileInsteadOfMove = true;

                try
                {
                    // MarkTranslated runs last, after AddToJob and UpdateData, so if either of
                    // those throws the object is not marked translated.
                    if (OnBeforeUpdate(jobId, xliffFilePath, origSklFileName, objectType, objectId, translatedLangId, origLangId, dateModified, out cancellationMessage))
                    {
						// When the object has no ID (-1), its ItemCount is recorded in the item ID
						// slot instead.
						AddToJob(job, localizable.SkeletonType, -1 == objectId ? localizable.ItemCount : objectId, localizable.Title, translatedLangId, dateModified, xliffFileName, origSklFileName, translatedContent, ref objSkl, ref targetTable);
                        localizable.UpdateData(origLangId);
                        locObjApi.MarkTranslated(objectType, objectId, translatedLangId, origLangId, dateModified);
                    }

                    // The strategy message is logged whether or not the update was cancelled, and
                    // it is logged under the translated language.
                    if (job != null && !string.IsNullOrEmpty(cancellationMessage))
                        jobFactory.CreateInformationEntry(job, cancellationMessage, translatedLangId);
                }
                finally
                {
                    // Strategies are notified even when AddToJob or UpdateData threw; the
                    // exception then continues to the outer catch.
                    OnAfterUpdate(jobId, xliffFilePath, origSklFileName, objectType, objectId, translatedLangId, origLangId, dateModified);
                }
                

                
                    // Example: a file under the temp folder such as temp\pack\a.xlf counts as
                    // unzipped, so temp\pack is removed once its last file has been moved out;
                    // loose top-level files never trigger a folder delete.
                    bool fromUnzip = xliffFilePath.IndexOf(localizationImportTempPath) > -1;
                    string xliffDirectory = Path.GetDirectoryName(xliffFilePath);
                    try
                    {
                        // If the move fails, the file is deleted so the next scan does not import
                        // it again, and the empty path tells OnAfterValidateXliff that it is gone.
                        xliffFilePath = MoveFile(xliffFilePath, xliffPath, xliffFileName);
                    }
                    catch
                    {
                        try
                        {
                            File.Delete(xliffFilePath);
                            xliffFilePath = string.Empty;
                        }
                        catch
                        { }
                    }
                    try
                    {
                        // Directory.Delete without recursion removes only an empty folder, which
                        // the file count check confirms just before.
                        if (fromUnzip && Directory.GetFiles(xliffDirectory).Length == 0)
                        {
                            Directory.Delete(xliffDirectory);
                        }
                    }
                    catch
                    { }
                #endregion
            }
            catch (Exception ex)
            {
                // A failure here is counted and recorded but not rethrown, so the caller's loop
                // continues with the next file.
                stats.ErrorCount++;
                string exMessage = ex.Message;
					 
                // When AddToJob created no target rows, the error is logged against the file name.
                // Otherwise the new skeleton row gets the generic error label, and every target
                // row gets the message and the Error state.
                if (targetTable == null || targetTable.Count == 0)
                {
                    jobFactory.CreateFileErrorEntry(job, xliffFileName, exMessage);
                }
                else
                {
                    if (objSkl != null)
                    {
                        objSkl.SetErrorMessage(GetMessage("lbl error"));
                        jobFactory.Update(objSkl);
                    }
                    foreach (LocalizationTargetRow targetRow in targetTable)
                    {
                        targetRow.SetErrorMessage(exMessage);
                        targetRow.State = Convert.ToInt32(LocalizationTargetRow.States.Error);
                    }
                    jobFactory.Update(targetTable);
                }
                try
                {
                    // The failed file is moved to the error folder; if that move fails, it stays
                    // where it is.
                    xliffFilePath = MoveFile(xliffFilePath, errorPath, xliffFileName);
                }
                catch
                {}
            }
            finally
            {
                // Runs for both success and failure, with the file's final path.
                OnAfterValidateXliff(jobId, xliffFilePath);
            }
        }

        #region Private

        /// <summary>
        /// Extracts each top-level zip in localizationPath into localizationImportTempPath under a
        /// folder named after the zip, each zip being one step of an UnzipFile sub-job with its own
        /// file row. A failing zip is counted, its file row gets the error, and the loop moves on;
        /// a zip is deleted only after it extracted without error. Example: a.zip succeeds and
        /// b.zip fails, giving errorCount 1, a sub-job completed with errors, and b.zip left for
        /// the next import.
        /// </summary>
        private void UnzipFilesForImport(string localizationPath, string xliffPath, out int errorCount)
        {
            errorCount = 0;

            bool successfulJob = false;
            string[] zipFiles = null;
            string zipFileName = null;
            string zipFileShortName = null;
            string unzipFolderName = null;
            LocalizationJobRow importJob = null;
            LocalizationJobFileRow processFile = null;
            int zipFileCount = 0;
            string jobTitle = string.Empty;
            try
            {
                zipFiles = Directory.GetFiles(localizationPath, "*.zip", SearchOption.TopDirectoryOnly);
                zipFileCount = zipFiles.Length;
                if (zipFileCount > 0)
                {
                    jobTitle = string.Format("({0})", zipFileCount);
                    importJob =
                        jobFactory.CreateSubJobEntry(
                            job, 
                            LocalizationJobRow.Types.UnzipFile, 
                            jobTitle, 
                            zipFileCount
                        );
                }

                // The temp folder is created even when there are no zips, because
                // ImportTranslation lists it next and Directory.GetFiles throws on a missing
                // folder.
                if (!Directory.Exists(localizationImportTempPath))
                    Directory.CreateDirectory(localizationImportTempPath);
                
                for (int i = 0; i < zipFileCount; i++)
                {
                    zipFileName = zipFiles[i];
                    zipFileShortName = Path.GetFileName(zipFileName);
                    unzipFolderName = Path.GetFileNameWithoutExtension(zipFileName);
                    importJob.CurrentStep = i + 1;
                    jobFactory.Update(importJob);

                    processFile = jobFactory.CreateFileEntry(importJob, zipFileShortName, -1, -1, -1);

                    try
                    {
                        // Example: pack.zip goes into a folder named pack. An existing folder is
                        // reused, and files in it with the same names are overwritten.
                        string importDirectoryName = Path.Combine(localizationImportTempPath, unzipFolderName);
                        if (!Directory.Exists(importDirectoryName))
                            Directory.CreateDirectory(importDirectoryName);

                        UnzipFiles(importJob.JobID, zipFileName, importDirectoryName, processFile);
                        File.Delete(zipFileName);
                    }
                    catch (Exception ex)
                    {
                        errorCount++;
                        processFile.SetErrorMessage(ex);
                        jobFactory.Update(processFile);
                    }
                }

                // With no zips, importJob is null and no sub-job state is written.
                if (importJob != null)
                {
                    if (errorCount == 0)
                        importJob.CompleteJob();
                    else
                        importJob.CompleteJobWithErrors();
                    jobFactory.Update(importJob);
                }
                successfulJob = true;
            }
            catch (DBConcurrencyException)
            {
                successfulJob = true;
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            finally
            {
                // On failure, the current file row is saved and the sub-job is marked cancelled.
                if (!successfulJob && processFile != null)
                    jobFactory.Update(processFile);
                processFile = null;

                if (!successfulJob && importJob != null)
                {
                    importJob.CancelJob();
                    jobFactory.Update(importJob);
                }
                importJob = null;
            }
        }

        /// <summary>
        /// Streams through the archive entry by entry and extracts into path. Path.GetFileName
        /// drops folder names inside the archive, so every entry lands directly in path and entries
        /// with the same name overwrite each other; directory entries give an empty name and are
        /// skipped. XLIFF files get a target file row, nested zips are extracted, processed
        /// recursively into the same folder and deleted, other allowed types are extracted without
        /// a row, and anything else is reported as an invalid file.
        /// </summary>
        private void UnzipFiles(long jobId, string zipFilePath, string path, LocalizationJobFileRow parentFile)
        {
            ICSharpCode.SharpZipLib.Zip.ZipInputStream zipInputStream = null;
            ICSharpCode.SharpZipLib.Zip.ZipEntry zipEntry = null;
            string fileName = null;

            try
            {
                zipInputStream = new ICSharpCode.SharpZipLib.Zip.ZipInputStream(File.OpenRead(zipFilePath));

                do
                {
                    zipEntry = zipInputStream.GetNextEntry();
                    if (zipEntry != null)
                    {
                        string unzippedFileName = zipEntry.Name;
                        // A strategy veto turns into an empty name, which skips the entry.
                        if (OnGetUnzippedFile(jobId, unzippedFileName))
                        {                            
                            fileName = System.IO.Path.GetFileName(unzippedFileName);
                        }
                        else
                        {
                            fileName = string.Empty;
                        }

                        if (fileName != String.Empty)
                        {
                            string fileExt = System.IO.Path.GetExtension(fileName);
                            // Both XLIFF extensions from the base class are accepted. The
                            // comparison is case-sensitive, so an extension in other letter case
                            // falls through to the later branches.
                            if (XliffFileNameExt == fileExt || XliffFileNameExt10 == fileExt)
                            {
                                UnzipCurrentFile(zipInputStream, System.IO.Path.Combine(path, fileName));
                                jobFactory.CreateTargetFileEntry(parentFile, fileName);
                            }
                            else if (ZipFileNameExt == fileExt)
                            {
                                string xliffZipFileName = Path.Combine(path, fileName);
                                LocalizationJobFileRow nestedZipFile = null;
                                nestedZipFile = jobFactory.CreateCompressedFileEntry(parentFile, fileName, -1);
                                UnzipCurrentFile(zipInputStream, xliffZipFileName);
                                // The nested archive gets its own compressed-file row, which
                                // becomes the parent of its entries' rows, and its JobID is what
                                // the hooks see for those entries.
                                UnzipFiles(nestedZipFile.JobID, xliffZipFileName, path, nestedZipFile);
                                try { File.Delete(xliffZipFileName); }
                                catch (Exception) { }
                            }
                            else if (contentApi.IsValidFileType(fileExt))
                            {
                                string xliffZipFileName = Path.Combine(path, fileName);
                                UnzipCurrentFile(zipInputStream, xliffZipFileName);
                            }
                            else
                            {
                                // Disallowed types are not extracted; the job gets an information
                                // note naming the file.
                                jobFactory.CreateInformationEntry(parentFile.LocalizationJobRow, string.Format("{0}. {1}: '{2}'", GetMessage("msg invalid file upload"), GetMessage("lbl generic file"), fileName), RequestInformation.ContentLanguage);
                            }
                        }
                    }
                } while (zipEntry != null);

                zipInputStream.Close();
                zipInputStream = null;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                zipEntry = null;
                // Closes the stream when an exception left it open; the normal path has already
                // closed it and set it to null.
                if (zipInputStream != null)
                {
                    zipInputStream.Close();
                    zipInputStream = null;
                }
            }
        }

        /// <summary>
        /// Copies the current entry's bytes from the zip stream into a new file, overwriting any
        /// existing file. ZipInputStream.Read returns 0 at the end of the current entry rather than
        /// the whole archive, which ends the loop and leaves the stream ready for GetNextEntry.
        /// </summary>
        private static void UnzipCurrentFile(ICSharpCode.SharpZipLib.Zip.ZipInputStream zipStream, string filePath)
        {
            FileStream outputFile = null;
            try
            {
                outputFile = File.Create(filePath);
                // A 2049-byte buffer; each read returns at most data.Length bytes, and only the
                // count read is written.
                byte[] data = new byte[2048 + 1];
                int size = 0;
                do
                {
                    size = zipStream.Read(data, 0, data.Length);
                    if (size > 0)
                    {
                        outputFile.Write(data, 0, size);
                    }
                }
                while (size != 0);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (outputFile != null)
                {
                    outputFile.Close();
                    outputFile = null;
                }
            }
        }

        #region Jobs
        /// <summary>
        /// Version 1.0 files skip validation entirely. Other versions are validated against the
        /// XLIFF schema for that version and a second, extension schema, then checked for
        /// translations; a file without translations gets its source copied into target rather than
        /// being rejected. A document that breaks the schema makes Validate throw, which fails the
        /// file.
        /// </summary>
        void ValidateXliff(long jobId, string xliffVersion, string xliffFilePath)
        {
            if ("1.0" == xliffVersion)
                return;

            string schemaFile = GetXsltFilePath(XliffSchemaFileNameFormat, xliffVersion);
            string extendedSchemaFile = GetXsltFilePath(JallavikXliffSchemaFileNameFormat, xliffVersion);
            // The schema set is filled once, on the first file validated by this instance.
            if (xliffValidator == null)
            {
                xliffValidator = new XmlDocument();
                // A null XmlResolver keeps the loader from fetching external resources such as a
                // DTD.
                xliffValidator.XmlResolver = null;
                xliffValidator.Schemas.Add(XliffNamespace(xliffVersion), schemaFile);
                xliffValidator.Schemas.Add("urn:jallavik:xliff", extendedSchemaFile);
            }

            xliffValidator.Load(xliffFilePath);

            // This performs schema validation.
            // When the document does not conform to the xliff schema for this version,
            // the Validate function will throw an exception.
            xliffValidator.Validate(null);

            // Ensure the xliff contains translations:
            // There must be both a <trans-unit/target> and a <bin-unit/bin-target> for each native trans-unit in the document.
            bool xliffTranslated = IsXliffTranslated(xliffFilePath, xliffVersion);

            // Example: a 1.2 file with trans-unit sources but no target elements is rewritten in
            // place by CopySourceToTarget and then accepted.
            if (xliffVersion != "1.0" && !xliffTranslated)
            {
                CopySourceToTarget(xliffVersion, xliffFilePath);

                xliffTranslated = true;
            }

            if (!xliffTranslated)
            {
                throw new Exception(GetMessage("msg xliff not translated"));
            }
        }

        /// <summary>
        /// Runs the version's copySourceToTarget XSLT over the file and overwrites the file with
        /// the result, so the merge step reads the rewritten XLIFF. The document is first loaded
        /// from the file, then its content is replaced by the transform output before it is saved.
        /// </summary>
        private void CopySourceToTarget(string xliffVersion, string xliffFilePath)
        {
            string xsltPath = GetXsltFilePath(CopySourceToTargetFileNameFormat, xliffVersion);

            XmlDocument xliffDoc = new XmlDocument();
            xliffDoc.XmlResolver = null;
            xliffDoc.Load(xliffFilePath);
            xliffDoc.InnerXml = EkXml.XSLTransform(
                xliffFilePath,
                xsltPath,
                true,
                true,
                xsltArgs,
                false,
                sklResolver,
                RequestInformation.ApplicationPath,
                false);

            xliffDoc.Save(xliffFilePath);
        }

        /// <summary>
        /// Example: version 1.2 gives urn:oasis:names:tc:xliff:document:1.2, used both as the
        /// schema target namespace and as the XPath prefix.
        /// </summary>
        private static string XliffNamespace(string xliffVersion)
        {
            return String.Format("urn:oasis:names:tc:xliff:document:{0}", xliffVersion);
        }

        /// <summary>
        /// A file counts as translated when it has at least one trans-unit/target, and either has
        /// no bin-unit/bin-source or has at least one bin-target; failing that, it still counts
        /// when it has a group carrying the extension menuid attribute. Each test checks existence
        /// anywhere in the document, not per unit. Example: one target and no binary units gives
        /// true; one target, a bin-source and no bin-target gives false unless such a group exists.
        /// </summary>
        private static bool IsXliffTranslated(string xliffFilePath, string xliffVersion)
        {            
            if ("1.0" == xliffVersion)
                return true;

            XmlReaderSettings readerSettings = new XmlReaderSettings();
            // DTDs are parsed, but with a null resolver, so external DTD files are not fetched.
            readerSettings.DtdProcessing = DtdProcessing.Parse;
            readerSettings.XmlResolver = null;
            XPathDocument doc;
            using (XmlReader reader = XmlReader.Create(xliffFilePath, readerSettings))
            {
                doc = new XPathDocument(reader);
            }
            XPathNavigator unwrapped = doc.CreateNavigator();            
            XmlNamespaceManager ns = new XmlNamespaceManager(unwrapped.NameTable);
            ns.AddNamespace("xlf", XliffNamespace(xliffVersion));
            ns.AddNamespace("tellara", "urn:jallavik:xliff");
            unwrapped.MoveToRoot();                  
            bool isTranslated = (
                    null != unwrapped.SelectSingleNode("//xlf:trans-unit/xlf:target", ns)
                    && (
                        (null == unwrapped.SelectSingleNode("//xlf:bin-unit/xlf:bin-source", ns))
                        || (null != unwrapped.SelectSingleNode("//xlf:bin-unit/xlf:bin-target", ns))
                        )
                );
            // A document with no target but a menu group still counts as translated.
            isTranslated = isTranslated
                || (!isTranslated && (unwrapped.Select("//xlf:group[@tellara:menuid]", ns).Count > 0));


            return isTranslated;
        }

        /// <summary>
        /// Records one imported file. It derives the skeleton file name from the XLIFF name,
        /// creates a new skeleton row holding the merged content, marks the original skeleton's
        /// existing targets for this language as translated, and attaches or creates target rows
        /// for the new skeleton. Example: a name ending in XliffFileNameExt gets that suffix
        /// replaced by SkeletonFileNameExt, while a name with neither XLIFF extension is used
        /// unchanged.
        /// </summary>
        private void AddToJob(LocalizationJobRow jobMerge, LocalizationSkeletonRow.Types itemType, long itemID, string itemTitle, int translatedLanguageID, DateTime lastEditDate, string xliffFileName, string origSklFileName, string translatedContent, ref LocalizationSkeletonRow objSkl, ref LocalizationTargetDataTable targetTable)
        {
            objSkl = null;
            targetTable = null;
            // objSkl and targetTable are reset before this try, so on an early failure the caller
            // sees null. A concurrency conflict below is swallowed, leaving whatever rows were
            // already saved.
            try
            {
                string sklFileName = xliffFileName;
                if (xliffFileName.EndsWith(XliffFileNameExt))
                {
                    sklFileName = xliffFileName.Substring(0, xliffFileName.Length - XliffFileNameExt.Length) + SkeletonFileNameExt;
                }
                else if (xliffFileName.EndsWith(XliffFileNameExt10))
                {
                    sklFileName = xliffFileName.Substring(0, xliffFileName.Length - XliffFileNameExt10.Length) + SkeletonFileNameExt;
                }

                // Determine the original skeleton's file name as specified by the imported skeleton's header:
                long origSklId = 0;
                long newSklId = 0;
                // The original skeleton's ID links the existing and the new target rows.
                origSklId = jobFactory.GetSkeletonIDByFileName(origSklFileName);

                objSkl = jobFactory.CreateSkeletonEntry(jobMerge, itemType, itemID, itemTitle, translatedLanguageID, lastEditDate, sklFileName, translatedContent);
                newSklId = objSkl.SkeletonID;

                LocalizationTargetDataTable matchedTargets = null;
                // Existing targets of the original skeleton in this language are flagged
                // translated, and their edit date is updated when one is known.
                matchedTargets = jobFactory.FindTargetByOriginalID(origSklId, translatedLanguageID);
                if (matchedTargets != null && matchedTargets.Count > 0)
                {
                    foreach (LocalizationTargetRow targetRow in matchedTargets)
                    {
                        if (lastEditDate != DateTime.MinValue) // Do not update version 1.0 xliff dates.
                            targetRow.LastEditDate = lastEditDate;
                        targetRow.State = Convert.ToInt32(LocalizationTargetRow.States.IsTranslated);
                    }
                    jobFactory.Update(matchedTargets);
                }

                // Pending target rows found by the XLIFF file name are bound to the new skeleton
                // and the original ID; when none exist, one new target row is created instead.
                targetTable = jobFactory.FindNewTargetFileEntries(xliffFileName);
                if (targetTable != null && targetTable.Count > 0)
                {
                    foreach (LocalizationTargetRow targetRow in targetTable)
                    {
                        targetRow.SkeletonID = newSklId;
                        targetRow.TargetLanguage = translatedLanguageID;
                        if (lastEditDate != DateTime.MinValue) // Do not update version 1.0 xliff dates.
                            targetRow.LastEditDate = lastEditDate;
                        targetRow.State = Convert.ToInt32(LocalizationTargetRow.States.IsTranslated);
                        targetRow.OriginalID = origSklId;
                    }
                    jobFactory.Update(targetTable);
                }
                else
                {
                    jobFactory.CreateTargetEntry(objSkl, translatedLanguageID, lastEditDate, xliffFileName, LocalizationTargetRow.States.IsTranslated, origSklId);
                }
            }
            catch (DBConcurrencyException)
            { }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }
        #endregion

        /// <summary>
        /// Creates the factory on first use and checks the Localization license feature. When the
        /// feature is not enabled, the field is cleared again and an exception thrown, so a later
        /// call repeats the check instead of reusing a factory.
        /// </summary>
        private void Ensure(ref LocalizationJobFactory memberObject)
        {
            if (memberObject == null)
            {
                memberObject = new LocalizationJobFactory(RequestInformation);
                if (!LicenseManager.IsFeatureEnable(RequestInformation, Feature.Localization))
                {
                    memberObject = null;
                    throw new Exception(new EkMessageHelper(RequestInformation).GetMessage("feature is locked") + " - " + Feature.Localization);
                }
            }
        }

        /// <summary>
        /// Reads forward only until the first element with the local name xliff and returns its
        /// version attribute, without loading the whole file. Returns empty when no such element
        /// exists; GetAttribute gives null when the element lacks a version attribute, and callers
        /// test with IsNullOrEmpty.
        /// </summary>
        private static string ReadXliffVersion(string xliffFilePath)
        {
            string xliffVersion = string.Empty;

            using (XmlTextReader xliffDoc = new XmlTextReader(xliffFilePath))
            {
                xliffDoc.XmlResolver = null; // We don't need any DTD resolution, so don't waste resources on it.

                while (xliffDoc.Read())
                {
                    // The first element we see is the root. If this document is not XLIFF, it won't 
                    // get very far with the validation, and we'll throw an exception.
                    if (XmlNodeType.Element == xliffDoc.NodeType
                        && xliffDoc.LocalName.Equals("xliff"))
                    {
                        xliffVersion = xliffDoc.GetAttribute("version");
                        break;
                    } // if
                } // while
            } // using
            
            return xliffVersion;
        }
        
        /// <summary>
        /// Serves skeleton content from the job database to the XSLT engine. A URI whose original
        /// string starts with the configured path has that prefix removed and the rest looked up as
        /// a skeleton file name, e.g. path C:\loc\ and URI C:\loc\page.skl look up page.skl. A URI
        /// that does not match, or a lookup with no row or no skeleton text, falls back to normal
        /// XmlUrlResolver loading.
        /// </summary>
        private class SkeletonResolver : XmlUrlResolver
        {
            private LocalizationJobFactory jobFactory;
            private string path;


            public SkeletonResolver(LocalizationJobFactory jobFactory, string path)
            {
                this.jobFactory = jobFactory;
                this.path = path;
            }

            public override object GetEntity(System.Uri absoluteUri, string role, Type typeOfObjectToReturn)
            {
                if (absoluteUri.IsAbsoluteUri)
                {
                    // OriginalString keeps the path as it was written, so the prefix test compares
                    // against the unescaped form.
                    string fileName = absoluteUri.OriginalString;
                    if (fileName.StartsWith(path))
                    {
                        fileName = fileName.Substring(path.Length);

                        LocalizationSkeletonRow skl;
                        skl = jobFactory.GetSkeletonByFileName(fileName);
                        if (skl != null && !skl.IsSkeletonNull())
                            return new System.Xml.XmlTextReader(new System.IO.StringReader(skl.Skeleton));
                    }
                }

                return base.GetEntity(absoluteUri, role, typeOfObjectToReturn);
            }
        }
        
        #endregion

        #region Structures
        /// <summary>
        /// A struct, so it has to be passed by ref to carry counts back; ImportXliffFile increments
        /// ErrorCount once per failed file.
        /// </summary>
        public struct Stats
        {
            public int ErrorCount;
        }
        #endregion
    }
}

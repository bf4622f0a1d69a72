using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Xslt;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Base for plug-ins that hook the XLIFF import and export pipeline. Every hook is an empty
    /// virtual, so a subclass overrides only the steps it cares about and the rest do nothing.
    /// </summary>
    public abstract class LocalizationStrategy : StrategyBase
    {
        /// <summary>
        /// Passed to the hooks that may stop the step. A handler sets the cancellation on these
        /// args, and CheckCancelAction then logs it and throws.
        /// </summary>
        public class CancellableLocalizationEventArgs : CmsEventArgs
        {
            /// <summary>
            /// The object id goes to CmsEventArgs. Only the job id, object type and message are
            /// kept here.
            /// </summary>
            public CancellableLocalizationEventArgs(long jobId, LocalizableCmsObjectType objectType, long objectId, EkRequestInformation requestInformation) : base(objectId, requestInformation)
            {
                this.JobId = jobId;
                this.ObjectType = objectType;
                // Starts empty rather than null, so handlers can append to or compare it without a
                // null check.
                this.ExceptionMessage = string.Empty;
            }

            /// <summary>
            /// For job-level events that concern no single object: the object id is -1 and the type
            /// defaults to Content. Handlers should check for -1 before treating ObjectId as an
            /// item.
            /// </summary>
            public CancellableLocalizationEventArgs(long jobId, EkRequestInformation requestInformation) : this(jobId, LocalizableCmsObjectType.Content, -1, requestInformation)
            { }

            /// <summary>
            /// Private setter: a handler can read the job but not point the event at another one.
            /// </summary>
            public long JobId { get; private set; }

            public LocalizableCmsObjectType ObjectType { get; private set; }

            /// <summary>
            /// The only writable property here, so a handler can report a failure reason back to
            /// the caller.
            /// </summary>
            public string ExceptionMessage { get; set; }
        }

        /// <summary>
        /// Passed to notification-only hooks. Unlike the cancellable args, it carries no
        /// ExceptionMessage.
        /// </summary>
        public class LocalizationEventArgs : CmsEventArgs
        {
            public LocalizationEventArgs(long jobId, LocalizableCmsObjectType objectType, long objectId, EkRequestInformation requestInformation) : base(objectId, requestInformation)
            {
                this.JobId = jobId;
                this.ObjectType = objectType;
            }

            /// <summary>
            /// Same job-level convention as the cancellable args: the object id is -1 and the type
            /// is Content.
            /// </summary>
            public LocalizationEventArgs(long jobId, EkRequestInformation requestInformation) : this(jobId, LocalizableCmsObjectType.Content, -1, requestInformation)
            { }

            public long JobId { get; private set; }

            public LocalizableCmsObjectType ObjectType { get; private set; }
        }
        
        /// <summary>
        /// Gives OnCreateXliff the skeleton and both locales as read-only context. The XLIFF text
        /// itself is changed through that hook's ref parameters, not through these args.
        /// </summary>
        public class CreateXliffEventArgs : LocalizationEventArgs
        {
            public CreateXliffEventArgs(long jobId, string skeleton, LocalizableCmsObjectType objectType, long objectId, LocaleData sourceLocale, LocaleData targetLocale, int skeletonType, string translatedXliffFilePath, EkRequestInformation requestInformation)
                : base(jobId, objectType, objectId, requestInformation)
            {
                // These values are fixed at construction and a handler cannot replace them.
                Skeleton = skeleton;
                SourceLocale = sourceLocale;
                TargetLocale = targetLocale;
                SkeletonType = skeletonType;
                TranslatedXliffFilePath = translatedXliffFilePath;
            }
            public string Skeleton { get; private set; }

            public LocaleData SourceLocale { get; private set; }

            public LocaleData TargetLocale { get; private set; }

            /// <summary>
            /// An int code passed through as given. This class places no range on it.
            /// </summary>
            public int SkeletonType { get; private set; }

            public string TranslatedXliffFilePath { get; private set; }
        }

        /// <summary>
        /// No state to set up. Derived strategies hold any state of their own.
        /// </summary>
        public LocalizationStrategy () 
        { }

        /// <summary>
        /// Occurs before importing a pack of translated items from Xliff files.
        /// </summary>
        /// <param name="xliffUrl">URL to xliff(zip) file </param>
        public virtual void OnBeforeImport(string xliffUrl, CancellableLocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before unzipping xliff(zip) file and before getting the full list of translation files.
        /// </summary>
        public virtual void OnGetImportList(List<string> fileNames, LocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs when the xliff file was been successfully unzipped.
        /// </summary>
        /// <param name="fileNameAndPath">Full name of file including path</param>
        public virtual void OnGetUnzippedFile(string fileNameAndPath, CancellableLocalizationEventArgs eventArgs)
        {}

        /// <summary>
        /// Occurs after getting the file names of decompressed Xliff files and before validating the Xliff file.
        /// </summary>
        public virtual void OnBeforeValidateXliff(string xliffFilePath, CancellableLocalizationEventArgs eventArgs)
        {}

        /// <summary>
        /// Occurs before merging the file.
        /// </summary>
        public virtual void OnBeforeMergeXliff(string xliffFilePath, string mergeXsltFilePath, ArgumentList args, XmlUrlResolver skeletonResolver, CancellableLocalizationEventArgs eventArgs) 
        { }

        /// <summary>
        /// Occurs after merging the file before returning the merge output. 
        /// </summary>
        public virtual void OnAfterMergeXliff(string xliffFilePath, ref string translatedContent, LocalizationEventArgs eventArgs)
        { }
        
        /// <summary>
        /// Occurs before updating the file to join translation with the skeleton. 
        /// </summary>
        public virtual void OnBeforeUpdate(string fileName, string skeletonFileName, int translatedLanguageID, int originalLanguageID, DateTime dateModified, CancellableLocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after updating the file with translated content.
        /// </summary>
        public virtual void OnAfterUpdate(string fileName, string skeletonFileName, int translatedLanguageID, int originalLanguageID, DateTime dateModified, LocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after validating the xliff file before starts translation. Can be used to cancel translation if the file is not valid.
        /// </summary>
        public virtual void OnAfterValidateXliff(string xliffFilePath, LocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after importing a pack of translated items from Xliff files.
        /// </summary>
        public virtual void OnAfterImport(LocalizationEventArgs eventArgs)
        { }

        //------------------------------------------- Export events -------------------------------------------

        /// <summary>
        /// Occurs at the beginning of the export process which can be canceled if needed.
        /// </summary>
        /// <param name="xliffPath">Xliff folder path</param>
        public virtual void OnBeforeExport(LocalizationExportJob exportJob, string xliffPath, CancellableLocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before exporting the content items from the export list.
        /// </summary>
        public virtual void OnGetExportList(LocalizationExportJob exportJob, List<LocalizableItem> itemList, LocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before exporting each item in the export list.
        /// </summary>
        public virtual void OnBeforeExportItem(LocalizableItem item, LocalizationState locState, CancellableLocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs when the skeleton file was created. Can be used to modify the skeleton file before saving.
        /// </summary>
        public virtual void OnCreateSkeleton(ref string fileName, ref string skeleton, LocalizationEventArgs eventArgs)
        { }
    
        /// <summary>
        /// Occurs when the Xliff file was created. Can be used to modify the Xliff file before saving.
        /// </summary>
        public virtual void OnCreateXliff(ref string fileName, ref string xliff, CreateXliffEventArgs eventArgs)
        { }
    
        /// <summary>
        /// Occurs after each item is exported.
        /// </summary>
        public virtual void OnAfterExportItem(LocalizableItem item, LocalizationEventArgs eventArgs)
        { }
    

        /// <summary>
        /// Occurs after each item all exports and before the export files are compressed. Can be canceled.
        /// </summary>
        public virtual void OnBeforeCompressFiles(int sourceLanguageId, List<LocaleData> targetLocales, string path, ref string xliffFileNameFormat, ref long maxZipFileSize, CancellableLocalizationEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the export files have been compressed.
        /// </summary>
        public virtual void OnAfterCompressFiles(LocalizationEventArgs eventArgs)
        { }
    
        /// <summary>
        /// Occurs before the export files are compressed. Can be canceled.
        /// </summary>
        public virtual void OnBeforeZipFiles(string path, ref string[] fileNamePatterns, ref string zipFilePath, ref string zipFileNameFormat, ref long maxZipFileSize, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the export files have been compressed.
        /// </summary>
        public virtual void OnAfterZipFiles(List<string> fileNames, List<string> zipFileNames, Dictionary<string, List<string>> filesPerZip, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after all files are exported. Xliff file(s) ready for downloading or sending via e-mail.
        /// </summary>
        public virtual void OnAfterExport (LocalizationEventArgs eventArgs)
        { }
    }
}

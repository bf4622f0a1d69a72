/*
 * Holds file and subdirectory include and exclude name lists plus a file-attribute exclusion mask
 * for a sync scope, and turns them into an EkFileSyncScopeFilter through
 * CreateNonObsoleteInstance. The properties return the stored lists themselves rather than copies,
 * so changes made through them show up in later conversions.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    //*** WARNING: This class needs to stay serializable for backwards-compat!
    [Obsolete("Do not use this class. Kept for backwards compatiblity only. Use EkFileSyncScopeFilter instead", false)]
    [Serializable]
    public class SyncScopeFilter
    {
        /// <summary>
        /// Under [Serializable], these private fields are what runtime serialization stores, so
        /// their names and types belong to the persisted form.
        /// </summary>
        private FileAttributes fileAttrsToExclude;
        private List<string> fileNamesToExclude;
        private List<string> fileNamesToInclude;
        private List<string> subDirectoriesToExclude;
        private List<string> subDirectoriesToInclude;

        public SyncScopeFilter()
        {
            // By default only the System attribute is excluded and all four lists start empty.
            this.fileAttrsToExclude = FileAttributes.System;
            Initialize();
        }

        /// <summary>
        /// Creates only the lists that are null and keeps the existing ones, so repeated calls
        /// never lose list contents.
        /// </summary>
        public void Initialize()
        {
            if (fileNamesToExclude == null)
            {
                fileNamesToExclude = new List<string>();
            }
            if (fileNamesToInclude == null)
            {
                fileNamesToInclude = new List<string>();
            }
            if (subDirectoriesToExclude == null)
            {
                subDirectoriesToExclude = new List<string>();
            }
            if (subDirectoriesToInclude == null)
            {
                subDirectoriesToInclude = new List<string>();
            }
        }

        /// <summary>
        /// Each list argument must be a List&lt;string&gt; or null, because it is cast rather than
        /// copied; any other IEnumerable throws InvalidCastException. The lists are stored by
        /// reference and Initialize is not called, so null arguments stay null.
        /// </summary>
        public SyncScopeFilter(IEnumerable<string> fileNameExcludes,
            IEnumerable<string> subdirectoryExcludes,
            FileAttributes attributeExcludeMask,
            IEnumerable<string> fileNameIncludes,
            IEnumerable<string> subdirectoryIncludes)
        {
            fileNamesToExclude = (List<string>)fileNameExcludes;
            subDirectoriesToExclude = (List<string>)subdirectoryExcludes;
            fileAttrsToExclude = attributeExcludeMask;
            fileNamesToInclude = (List<string>)fileNameIncludes;
            subDirectoriesToInclude = (List<string>)subdirectoryIncludes;
        }
        /// <summary>
        /// Hands the current lists and mask to the newer filter in its parameter order: file-name
        /// excludes, subdirectory excludes, attribute mask, file-name includes, subdirectory
        /// includes.
        /// </summary>
        public EkFileSyncScopeFilter CreateNonObsoleteInstance()
        {
            return new EkFileSyncScopeFilter(FileNameExcludes, SubdirectoryExcludes, AttributeExcludeMask, FileNameIncludes, SubdirectoryIncludes);
        }
        public FileAttributes AttributeExcludeMask
        {
            get { return this.fileAttrsToExclude; }
            set { this.fileAttrsToExclude = value; }
        }
        public List<string> FileNameExcludes
        {
            get { return fileNamesToExclude; }
            set { fileNamesToExclude = value; }
        }
        public List<string> FileNameIncludes
        {
            get { return fileNamesToInclude; }
            set { fileNamesToInclude = value; }
        }
        public List<string> SubdirectoryExcludes
        {
            get { return subDirectoriesToExclude; }
            set { subDirectoriesToExclude = value; }
        }
        public List<string> SubdirectoryIncludes
        {
            get { return subDirectoriesToInclude; }
            set { subDirectoriesToInclude = value; }
        }
    }
}

/*
 * Shared groundwork for localization jobs. The constructor creates content, catalog, locale,
 * localization and library API objects for one request and resolves the physical application root.
 * InitLocalizationData must run before the xliff fields are used: it derives a per-user working
 * folder under the library file directory's "localization" folder, named from a timestamp taken
 * when the instance is created. XSLT stylesheets are located by XLIFF version. Static helpers
 * switch the request's language, preview mode or identity only for the length of a callback, and
 * file helpers write, read, move and copy files, creating a missing target directory on the way;
 * caught exceptions go to EkException.ThrowException.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Web;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Library;
using Jallavik.Cms.Xslt;
using Jallavik.Cms.BusinessObjects.Content;
using Jallavik.Cms.User;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// Base for localization business objects; derived classes share the API objects, the job
    /// fields and the folder layout defined by the constants below.
    /// </summary>
    internal class LocalizationCommon : CmsBusinessObject
    {
        protected Jallavik.Cms.BusinessObjects.Content.Content contentRef;
        protected ICatalogEntry catalogManagerRef;
        protected EkContent contentApi;
        protected LocaleManager localeApi;
        protected LocalizationObject locObjApi;
        protected LocalizationJobFactory jobFactory;
        protected Jallavik.Cms.LocalizationJobDataSet.LocalizationJobRow job;
        /// <summary>
        /// Captured once per instance in UTC, so every GetSubdirectoryName call on the same
        /// instance yields the same folder name for a given user.
        /// </summary>
        protected DateTime jobTimestamp = DateTime.UtcNow;
        protected long userId;
        protected ArgumentList xsltArgs;
        protected HttpServerUtility currentServer = null;
        private EkLibrary libraryApi = null;
        protected string applicationPath = String.Empty;
        protected string localizationUrl = String.Empty;
        protected string subdirectoryName = String.Empty;
        protected string xliffUrl = String.Empty;
        protected string xliffPath = String.Empty;

        protected const string XsltSubdirectory = "Localization\\XLIFF";
        protected const string LocalizationDirectory = "localization";
        protected const string AuxFilesDirectory = "files";
        protected const string MergedDirectory = "merged";
        protected const string ImportTempDirectory = "importtemp";
        protected const string ErrorDirectory = "error";
        /// <summary>
        /// Expands to "xlf", a compact timestamp, "_u" and the user id; GetSubdirectoryName shows
        /// how the timestamp part is built.
        /// </summary>
        protected const string DirectoryFormat = "xlf{0}_u{1}";
        protected const string FileNameFormat = "{0}{1}_{2}";
        protected const string SkeletonFileNameExt = "_skl.xml";
        protected const string SkeletonFileNameFormat = "{0}{1}_{2}_skl.xml";
        protected const string XliffFileNameExt = ".xlf";
        protected const string XliffFileNameExt10 = ".xml";
        protected const string ZipFileNameExt = ".zip";

            /// <summary>
            /// currentServer is kept for MapPath and must not be null, because the last line here
            /// already maps the application path through it.
            /// </summary>
            public LocalizationCommon(EkRequestInformation reqInfo, HttpServerUtility currentServer) : base(reqInfo)
            {
                this.currentServer = currentServer;
                libraryApi = new EkLibrary(this.RequestInformation);
                contentRef = new Jallavik.Cms.BusinessObjects.Content.Content(RequestInformation);
                catalogManagerRef = Jallavik.Cms.ObjectFactory.GetCatalogEntry(RequestInformation);
                contentApi = new EkContent(RequestInformation);
                locObjApi = new LocalizationObject(RequestInformation);
                localeApi = new LocaleManager(RequestInformation);
                // Physical root of the web application; GetXsltFilePath builds stylesheet paths
                // from it rather than from a virtual URL.
                applicationPath = currentServer.MapPath(RequestInformation.ApplicationPath);
            }

        public string GetLocalizationUrl()
        {
            string url = string.Empty;
            try
            {
                // The library's configured file directory is the base URL, and "localization" is
                // appended beneath it.
                url = Convert.ToString(libraryApi.GetLibrarySettingsv2_0()["FileDirectory"]);
                url = EkFunctions.QualifyURL(url, LocalizationDirectory);
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return url;
        }

        public string GetLocalizationImportUrl()
        {
            // Imported translations are expected in the "merged" folder under the localization
            // URL.
            return EkFunctions.QualifyURL(GetLocalizationUrl(), MergedDirectory);
        }

        /// <summary>
        /// Pass one of the folder constants, such as AuxFilesDirectory or ImportTempDirectory.
        /// localizationUrl must be set before xliffUrl is composed from it, and xliffPath is only
        /// the physical mapping of xliffUrl.
        /// </summary>
        protected void InitLocalizationData(string commonDirectoryName)
        {
            this.userId = RequestInformation.UserId;
            this.localizationUrl = GetLocalizationUrl();
            this.subdirectoryName = GetSubdirectoryName(RequestInformation.UserId);
            this.xliffUrl = EkFunctions.QualifyURL(this.localizationUrl, commonDirectoryName, this.subdirectoryName);
            this.xliffPath = MapPath(this.xliffUrl);
            this.xsltArgs = new ArgumentList();
        }

        protected string GetSubdirectoryName(long userId)
        {
            string subdirectoryName = string.Empty;
            try
            {
                // The "s" format gives a sortable yyyy-MM-ddTHH:mm:ss string; removing the dashes
                // and colons leaves yyyyMMddTHHmmss. For user 42 the result is "xlf", those
                // fifteen characters, then "_u42".
                string timestampText = jobTimestamp.ToString("s");
                timestampText = timestampText.Replace("-", string.Empty).Replace(":", string.Empty);
                subdirectoryName = string.Format(DirectoryFormat, timestampText, userId.ToString());
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return subdirectoryName;
        }

        protected string GetXsltFilePath(string xsltFileNameFormat, string xliffVersion)
        {
            string xsltFilePath;

            // An empty or null version falls back to the version configured on the request.
            if (string.IsNullOrEmpty(xliffVersion))
            {
                xliffVersion = RequestInformation.XliffVersion;
            }

            xliffVersion = EkFunctions.HtmlEncode(xliffVersion);
            // Dots are stripped before the version is placed into the file name format, so version
            // "1.2" fills the {0} placeholder as "12".
            string xsltFileName = string.Format(xsltFileNameFormat, xliffVersion.Replace(".", string.Empty));
            xsltFilePath = EkFunctions.QualifyURL(applicationPath, XsltSubdirectory, xsltFileName);

            // A version with no matching stylesheet on disk is reported as unsupported instead of
            // failing later during the transform.
            if (!File.Exists(xsltFilePath))
            {
                throw new NotSupportedException(string.Format("Unknown XLIFF version: {0}.", xliffVersion));
            }
            return xsltFilePath;
        }

        protected string MapPath(string path)
        {
            return this.currentServer.MapPath(path);
        }

        protected List<Jallavik.Cms.Extensibility.LocalizationStrategy> StrategyList
        {
            get
            {
                // Strategies registered under "Localization" are loaded on first access and cached
                // for the life of this instance.
                if (strategyList == null)
                {
                    strategyList = Jallavik.Cms.ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.LocalizationStrategy>("Localization");
                }
                return strategyList;
            }
        }
        private List<Jallavik.Cms.Extensibility.LocalizationStrategy> strategyList;


        /// <summary>
        /// The original content language is restored in the finally block, so it comes back even
        /// when the procedure throws.
        /// </summary>
        internal static void UsingLanguage(EkRequestInformation reqInfo, int languageId, Action procedure)
        {
            int previousLanguageId = reqInfo.ContentLanguage;
            try
            {
                reqInfo.ContentLanguage = languageId;
                procedure();
            }
            finally
            { reqInfo.ContentLanguage = previousLanguageId; }
        }

        /// <summary>
        /// Like UsingLanguage, but it also forces preview mode; both values are restored in the
        /// finally block.
        /// </summary>
        internal static void UsingPreviewLanguage(EkRequestInformation reqInfo, int languageId, Action procedure)
        {
            int previousLanguageId = reqInfo.ContentLanguage;
            bool previousPreviewMode = reqInfo.PreviewMode;

            try
            {
                reqInfo.PreviewMode = true;
                reqInfo.ContentLanguage = languageId;
                procedure();
            }
            finally
            {
                reqInfo.ContentLanguage = previousLanguageId;
                reqInfo.PreviewMode = previousPreviewMode;
            }
        }

        /// <summary>
        /// Runs the procedure as the internal administrator by replacing both CallerId and UserId.
        /// Both are restored in the finally block, so the elevation never outlasts the call, even
        /// when the procedure throws.
        /// </summary>
        internal static void UsingElevation(EkRequestInformation reqInfo, Action procedure)
        {
            const long administratorId = EkConstants.InternalAdmin;
            long callerId;
            long userId;

            callerId = reqInfo.CallerId;
            userId = reqInfo.UserId;
            try
            {
                reqInfo.CallerId = administratorId;
                reqInfo.UserId = administratorId;
                procedure();
            }
            finally
            {
                reqInfo.CallerId = callerId;
                reqInfo.UserId = userId;
            }
        }

        /// <summary>
        /// Looks up the request's current user; both names stay empty when the lookup returns
        /// nothing or an empty collection.
        /// </summary>
        internal static void GetUserName(EkRequestInformation reqInfo, out string firstName, out string lastName)
        {
            firstName = string.Empty;
            lastName = string.Empty;

            EkUser userApi = new EkUser(reqInfo);
            Microsoft.VisualBasic.Collection o = null;

            try
            {
                o = userApi.GetUserByIDv2_0(reqInfo.UserId, false);

                if (o != null && o.Count > 0)
                {
                    lastName = Convert.ToString(o["LastName"]);
                    firstName = Convert.ToString(o["FirstName"]);
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            finally
            {
                o = null;
                userApi = null;
            }
        }

        /// <summary>
        /// Writes UTF-8 text, which File.WriteAllText prefixes with a byte-order mark. If the
        /// folder is missing, it creates the whole directory path and retries the write once.
        /// </summary>
        public static void WriteFile(string path, string fileName, string text)
        {
            try
            {
                string absoluteFileName = null;
                absoluteFileName = EkFunctions.QualifyURL(path, fileName);
                try
                {
                    File.WriteAllText(absoluteFileName, text, Encoding.UTF8);
                }
                catch (System.IO.DirectoryNotFoundException)
                {
                    Directory.CreateDirectory(path);
                    File.WriteAllText(absoluteFileName, text, Encoding.UTF8);
                }
            }
            catch (System.Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }

        /// <summary>
        /// Reads the file with File.ReadAllText's default encoding detection, so the UTF-8 text
        /// written by WriteFile reads back as written.
        /// </summary>
        public static string ReadFile(string path, string fileName)
        {
            string text = string.Empty;
            try
            {
                text = File.ReadAllText(EkFunctions.QualifyURL(path, fileName));
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return text;
        }

        /// <summary>
        /// Returns the destination path; a missing destination folder is created and the move
        /// retried once.
        /// </summary>
        public static string MoveFile(string sourceFilePath, string path, string fileName)
        {
            string absoluteFilePath = string.Empty;

            try
            {
                absoluteFilePath = EkFunctions.QualifyURL(path, fileName);
                try
                {
                    File.Move(sourceFilePath, absoluteFilePath);
                }
                catch (System.IO.DirectoryNotFoundException)
                {
                    Directory.CreateDirectory(path);
                    File.Move(sourceFilePath, absoluteFilePath);
                }
                catch (System.IO.IOException)
                {
                    // The destination path is an existent file.
                    if (!File.Exists(absoluteFilePath))
                    {
                        throw;
                    }
                    // File.Move will not replace an existing file, so the file is copied with
                    // overwrite and the source is then deleted, which gives a move that replaces
                    // the target.
                    File.Copy(sourceFilePath, absoluteFilePath, true);
                    File.Delete(sourceFilePath);
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }

            return absoluteFilePath;
        }

        /// <summary>
        /// Returns the file name actually used. That is the original name for Overwrite and Ignore,
        /// or a numbered variant when CreateUniqueName has to avoid a clash. The loop repeats after
        /// creating a missing folder or choosing a new name.
        /// </summary>
        public static string CopyFile(string sourceFilePath, string path, string fileName, CopyExistingFileBehavior behavior)
        {
            try
            {
                bool isCopyCompleted = false;
                string fileNameWithoutExt = string.Empty;
                string fileExt = string.Empty;
                int uniqueNameIndex = 2;
                while (!isCopyCompleted)
                {
                    string absoluteFilePath = EkFunctions.QualifyURL(path, fileName);
                    try
                    {
                        File.Copy(sourceFilePath, absoluteFilePath, behavior == CopyExistingFileBehavior.Overwrite);
                        isCopyCompleted = true;
                    }
                    catch (System.IO.DirectoryNotFoundException)
                    {
                        // If the folder already exists, the missing directory must belong to the
                        // source path, so creating it would not help and the exception is
                        // rethrown.
                        if (Directory.Exists(path))
                        {
                            throw;
                        }
                        Directory.CreateDirectory(path);
                        // New directory, so don't need to worry about overwrite or unique name.
                    }
                    catch (System.IO.IOException)
                    {
                        // The destination path is an existent file.
                        if (!File.Exists(sourceFilePath) || !File.Exists(absoluteFilePath))
                        {
                            throw;
                        }
                        // Numbered names run from (2) to (99); past that, or for other behaviors,
                        // the loop ends without copying.
                        if (CopyExistingFileBehavior.CreateUniqueName == behavior && uniqueNameIndex < 100)
                        {
                            if (string.IsNullOrEmpty(fileNameWithoutExt))
                            {
                                // The base name and extension come from the original name only
                                // once, so each retry replaces the suffix instead of stacking it
                                // ("a (3).txt", not "a (2) (3).txt").
                                fileNameWithoutExt = Path.GetFileNameWithoutExtension(fileName);
                                fileExt = Path.GetExtension(fileName);
                            }
                            // The index ({2}) goes before the extension ({1}): "report.xlf"
                            // becomes "report (2).xlf", then "report (3).xlf".
                            fileName = string.Format(@"{0} ({2}){1}", fileNameWithoutExt, fileExt, uniqueNameIndex++);
                        }
                        else
                        {
                            // With Ignore, the existing destination file is kept unchanged and the
                            // original name is returned.
                            isCopyCompleted = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
            return fileName;
        }

        /// <summary>
        /// Chooses what CopyFile does when the destination file already exists: keep it, replace
        /// it, or copy under a numbered name.
        /// </summary>
        public enum CopyExistingFileBehavior
        {
            Ignore, Overwrite, CreateUniqueName
        }
    }
}

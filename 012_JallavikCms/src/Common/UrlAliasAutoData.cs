/*
 * Holds one automatic URL alias rule: site, alias type, source, file extension, page-name style,
 * host, paths, content id and timestamp. It derives from CmsData<UrlAliasAutoData> and overrides
 * its Id. The field initializers and the short constructor give every unset member zero, an empty
 * string, false, IDNumber or DateTime.MinValue. The one derived value, FormattedSelectedPath,
 * normalizes SelectedPath on each read through PrepareSelectedPath. Its result depends on
 * AutoAliasType and SiteId as they stand at that moment, so set those first.
 */
namespace Jallavik.Cms.Common
{
    using System;
    using System.ComponentModel;
    
    using Jallavik.Cms.Common;


    [Serializable()]
    public class UrlAliasAutoData : Jallavik.Cms.CmsData<UrlAliasAutoData>
    {
        #region Core Methods

        public UrlAliasAutoData()
        {
        }

        /// <summary>
        /// Fills the fifteen remaining arguments with the same zero, empty, false, IDNumber and
        /// DateTime.MinValue values the field initializers use. So this constructor differs from
        /// the parameterless one only in the four given values, plus AutoAliasType, which the
        /// parameterless one leaves unset. The arguments are positional, so any change to the full
        /// constructor's parameter list must be matched here.
        /// </summary>
        public UrlAliasAutoData(long siteId, Jallavik.Cms.Common.EkEnumeration.AutoAliasType autoAliasType, long sourceId, string fileExtension) :
            this(siteId, autoAliasType, sourceId, fileExtension, 0, string.Empty, string.Empty, 0, string.Empty, false, string.Empty, Jallavik.Cms.Common.EkEnumeration.AutoAliasNameType.IDNumber, string.Empty, string.Empty, string.Empty, System.DateTime.MinValue, 0, string.Empty, string.Empty)
        {
        }

        /// <summary>
        /// Assigns every field directly with no checks, so a null string passed here is what the
        /// plain getter later returns. PrepareSelectedPath still turns a null selectedPath into an
        /// empty string.
        /// </summary>
        public UrlAliasAutoData(long siteId, Jallavik.Cms.Common.EkEnumeration.AutoAliasType autoAliasType, long sourceId, string fileExtension, long autoId, string aliasName, string target, int languageId, string sourceName, bool isEnabled, string example, Jallavik.Cms.Common.EkEnumeration.AutoAliasNameType pagenametype, string replacementCharacter, string hostName, string selectedPath, System.DateTime timeStamp, long contentId, string excludedPath, string sourceParmname)
        {
            this._SiteId = siteId;
            this._AutoAliasType = autoAliasType;
            this._SourceId = sourceId;
            this._FileExtension = fileExtension;

            this._AutoId = autoId;
            this._AliasName = aliasName;
            this._Target = target;
            this._LanguageId = languageId;
            this._SourceName = sourceName;
            this._IsEnabled = isEnabled;
            this._Example = example;
            this._PageNameType = pagenametype;
            this._ReplacementCharacter = replacementCharacter;
            this._HostName = hostName;
            this._SelectedPath = selectedPath;
            this._TimeStamp = timeStamp;
            this._ContentId = contentId;
            this._ExcludedPath = excludedPath;
            this._SourceParmName = sourceParmname;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Backs both Id and the obsolete AutoId.
        /// </summary>
        long _AutoId = 0;
        string _AliasName = string.Empty;
        string _Target = string.Empty;
        long _SiteId = 0;
        /// <summary>
        /// Has no initializer, so the parameterless constructor leaves this at the enum's default
        /// value. PrepareSelectedPath strips the first segment only when this is Content.
        /// </summary>
        Jallavik.Cms.Common.EkEnumeration.AutoAliasType _AutoAliasType;
        int _LanguageId = 0;
        string _FileExtension = string.Empty;
        long _SourceId = 0;
        string _SourceName = string.Empty;
        bool _IsEnabled = false;
        string _Example = string.Empty;
        Jallavik.Cms.Common.EkEnumeration.AutoAliasNameType _PageNameType = Jallavik.Cms.Common.EkEnumeration.AutoAliasNameType.IDNumber;
        string _ReplacementCharacter = string.Empty;
        string _HostName = string.Empty;
        string _SelectedPath = string.Empty;
        System.DateTime _TimeStamp = System.DateTime.MinValue;
        long _ContentId = 0;
        string _ExcludedPath = string.Empty;
        string _SourceParmName = string.Empty;

        /// <summary>
        /// A unique ID for the alias.
        /// </summary>
        public override long Id
        {
            get
            {
                return _AutoId;
            }

            set
            {
                _AutoId = value;
            }
        }

        /// <summary>
        /// Reads and writes the same _AutoId as Id, so a change through either is seen by both; it
        /// is hidden from editors but still public.
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use Id.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long AutoId
        {
            get
            {
                return _AutoId;
            }

            set
            {
                _AutoId = value;
            }
        }
        
        /// <summary>
        /// The name of the alias.
        /// </summary>
        public string AliasName
        {
            get
            {
                return _AliasName;
            }

            set
            {
                _AliasName = value;
            }
        }

        /// <summary>
        /// The target URL of the redirect. 
        /// </summary>
        public string Target
        {
            get
            {
                return _Target;
            }

            set
            {
                _Target = value;
            }
        }

        /// <summary>
        /// Site ID
        /// </summary>
        public long SiteId
        {
            get
            {
                return _SiteId;
            }

            set
            {
                _SiteId = value;
            }
        }

        /// <summary>
        /// The type of alias.
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.AutoAliasType AutoAliasType
        {
            get
            {
                return _AutoAliasType;
            }

            set
            {
                _AutoAliasType = value;
            }
        }

        /// <summary>
        /// The id of the associated language.
        /// </summary>
        public int LanguageId
        {
            get
            {
                return _LanguageId;
            }

            set
            {
                _LanguageId = value;
            }
        }

        /// <summary>
        /// The file extension for SelectedPath and the page name.
        /// </summary>
        public string FileExtension
        {
            get
            {
                return _FileExtension;
            }

            set
            {
                _FileExtension = value;
            }
        }

        /// <summary>
        /// The identifier associated with a specific sub level of the new architecture.
        /// </summary>
        public long SourceId
        {
            get
            {
                return _SourceId;
            }

            set
            {
                _SourceId = value;
            }
        }

        /// <summary>
        /// Source name.
        /// </summary>
        public string SourceName
        {
            get
            {
                return _SourceName;
            }

            set
            {
                _SourceName = value;
            }
        }

        /// <summary>
        /// Whether or not the auto alias rule should be evaluated by the system.
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return _IsEnabled;
            }

            set
            {
                _IsEnabled = value;
            }
        }

        /// <summary>
        /// An example for the case rule.
        /// </summary>
        public string Example
        {
            get
            {
                return _Example;
            }

            set
            {
                _Example = value;
            }
        }

        /// <summary>
        /// The type of page name.  ID or Title.
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.AutoAliasNameType PageNameType
        {
            get
            {
                return _PageNameType;
            }

            set
            {
                _PageNameType = value;
            }
        }

        /// <summary>
        /// The replacement character.
        /// </summary>
        public string ReplacementCharacter
        {
            get
            {
                return _ReplacementCharacter;
            }

            set
            {
                _ReplacementCharacter = value;
            }
        }

        /// <summary>
        /// The project domain.
        /// </summary>
        public string HostName
        {
            get
            {
                return _HostName;
            }

            set
            {
                _HostName = value;
            }
        }

        /// <summary>
        /// The path part of the url.
        /// </summary>
        public string SelectedPath
        {
            get
            {
                return _SelectedPath;
            }

            set
            {
                _SelectedPath = value;
            }
        }

        /// <summary>
        /// Read-only and not cached: each read runs PrepareSelectedPath on the raw SelectedPath.
        /// The stored SelectedPath never changes, and the result follows the current AutoAliasType
        /// and SiteId.
        /// </summary>
        public string FormattedSelectedPath
        {
            get
            {
                return PrepareSelectedPath(_SelectedPath);
            }
        }

        /// <summary>
        /// The timestamp.
        /// </summary>
        public System.DateTime TimeStamp
        {
            get
            {
                return _TimeStamp;
            }

            set
            {
                _TimeStamp = value;
            }
        }

        /// <summary>
        /// The id of the content.
        /// </summary>
        public long ContentId
        {
            get
            {
                return _ContentId;
            }

            set
            {
                _ContentId = value;
            }
        }

        /// <summary>
        /// The excluded path.
        /// </summary>
        public string ExcludedPath
        {
            get
            {
                return _ExcludedPath;
            }

            set
            {
                _ExcludedPath = value;
            }
        }

        /// <summary>
        /// Source Parameter Name.
        /// The parameter name on the source, such as a folder_id.
        /// </summary>
        public string SourceParmName
        {
            get
            {
                return _SourceParmName;
            }

            set
            {
                _SourceParmName = value;
            }
        }
        #endregion

        #region Helper Methods

        /// <summary>
        /// Normalizes a path in a fixed order: backslashes become forward slashes, trailing slashes
        /// are removed, and a leading slash is ensured. Then, for Content aliases with a positive
        /// SiteId, the first segment is dropped. The order matters: trimming before adding the
        /// leading slash turns "/" into "" and then back into "/".
        /// </summary>
        private string PrepareSelectedPath(String path)
        {
            string result = string.Empty;
            // TrimEnd with this array removes every trailing slash, not just one, so "news//"
            // becomes "news".
            Char[] charToTrim = { char.Parse("/") };

            // Empty input also returns here, before the Content branch, so an empty path never
            // gains a leading slash.
            if (String.IsNullOrEmpty(path)) // avoid exception when path is NULL.
                return String.Empty;

            // force all forward slashes
            path = path.Replace(@"\", "/");

            // force no trailing slash
            path = path.TrimEnd(charToTrim);

            // force a leading forward slash
            if (!path.StartsWith("/"))
            {
                // Example: "news\2020\" becomes "news/2020/", then "news/2020", then "/news/2020".
                path = "/" + path;
            }

            // Only Content aliases with SiteId above zero drop their first segment. Other alias
            // types, and a SiteId of zero or less, keep the full normalized path.
            if (this._AutoAliasType == Jallavik.Cms.Common.EkEnumeration.AutoAliasType.Content && this._SiteId > 0)
            {
                int firstSlashIndex = 0;

                // Searching from index 1 skips the leading slash, so the match is the slash after
                // the first segment. For "/site/news/2020" it is 5, giving "/news/2020". A bare
                // "/" also yields -1.
                firstSlashIndex = path.IndexOf("/", 1);

                // When the path has only one segment, IndexOf returns -1 and nothing remains.
                path = firstSlashIndex >= 0 ? path.Substring(firstSlashIndex) : string.Empty;


            }

            // A non-empty result always starts with "/" and, apart from a bare "/", never ends
            // with one; the Content branch may instead return an empty string.
            return path;
        }



        #endregion
    }
}

namespace Jallavik.Cms.Common
{
    using System;
    using System.ComponentModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// A manual URL alias for a single content item. Id and the obsolete AliasId share _AliasId.
    /// </summary>
    [Serializable()]
    public class UrlAliasManualData : Jallavik.Cms.CmsData<UrlAliasManualData>
    {
        #region Core Methods
        public UrlAliasManualData()
        {
        }

        /// <summary>
        /// SiteId, language, target and the flags are not set here and stay at their defaults.
        /// </summary>
        public UrlAliasManualData(long contentId, long libraryId, string aliasName, string fileExtension)
        {
            _AliasName = aliasName;
            _FileExtension = fileExtension;
            _ContentId = contentId;
            _LibraryId = libraryId;
        }

        /// <summary>
        /// Same as the longer overload, but LibraryId stays at 0.
        /// </summary>
        public UrlAliasManualData(long contentId, string aliasName, string fileExtension)
        {
            _AliasName = aliasName;
            _FileExtension = fileExtension;
            _ContentId = contentId;
        }
        #endregion

        #region Properties

        long _SiteId;
        long _AliasId;
        long _LibraryId;
        long _ContentId;
        int _ContentLanguage;
        string _ContentTitle = string.Empty;
        string _AliasName = string.Empty;
        string _QueryString = string.Empty;
        Jallavik.Cms.Common.EkEnumeration.QueryStringActionType _QueryStringAction;
        bool _IsDefault;
        bool _IsEnabled;
        string _Target = string.Empty;
        string _FileExtension = string.Empty;
        string _DisplayAlias = string.Empty;
        string _HostName = string.Empty;
        string _AliasPageName = string.Empty;
        /// <summary>
        /// There is no initializer here, so the default is DateTime.MinValue.
        /// </summary>
        System.DateTime _TimeStamp;

        /// <summary>
        /// Gets or sets the site id.
        /// </summary>
        /// <value>The site id.</value>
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
        /// The id of the alias.
        /// </summary>
        public override long Id
        {
            get
            {
                return _AliasId;
            }

            set
            {
                _AliasId = value;
            }
        }

        /// <summary>
        /// An alias of Id kept for older callers; both properties read and write _AliasId.
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use Id.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long AliasId
        {
            get
            {
                return _AliasId;
            }

            set
            {
                _AliasId = value;
            }
        }

        /// <summary>
        /// Library id.
        /// </summary>
        public long LibraryId
        {
            get
            {
                return _LibraryId;
            }

            set
            {
                _LibraryId = value;
            }
        }

        /// <summary>
        /// Content id.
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
        /// Content language.
        /// </summary>
        public int ContentLanguage
        {
            get
            {
                return _ContentLanguage;
            }

            set
            {
                _ContentLanguage = value;
            }
        }

        /// <summary>
        /// Content title.
        /// </summary>
        public string ContentTitle
        {
            get
            {
                return _ContentTitle;
            }

            set
            {
                _ContentTitle = value;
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
        /// The Query String values that need to be appended to the URL.
        /// </summary>
        public string QueryString
        {
            get
            {
                // The getter never returns null, even when null was assigned. Other string
                // properties do not get this protection.
                if (_QueryString == null)
                {
                    return string.Empty;
                }

                return _QueryString;
            }

            set
            {
                _QueryString = value;
            }
        }

        /// <summary>
        /// Query string action.
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.QueryStringActionType QueryStringAction
        {
            get
            {
                return _QueryStringAction;
            }

            set
            {
                _QueryStringAction = value;
            }
        }

        /// <summary>
        /// Default value that indicates if the alias value is the default value.
        /// </summary>
        public bool IsDefault
        {
            get
            {
                return _IsDefault;
            }

            set
            {
                _IsDefault = value;
            }
        }

        /// <summary>
        /// Value that indicates if this alias is enabled.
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
        /// Target value associated with the alias. This value is appended to the root module to create a unique URL.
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
        /// File extension.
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
        /// Display alias.
        /// </summary>
        public string DisplayAlias
        {
            get
            {
                return _DisplayAlias;
            }

            set
            {
                _DisplayAlias = value;
            }
        }

        /// <summary>
        /// Host name. This value identifies the domain of the alias.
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
        /// Alias page name.
        /// </summary>
        public string AliasPageName
        {
            get
            {
                return _AliasPageName;
            }

            set
            {
                _AliasPageName = value;
            }
        }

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
        #endregion
    }
}

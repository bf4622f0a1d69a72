namespace Jallavik.Cms.Common
{
    using System;
    using Jallavik.Cms.Common;
    using System.ComponentModel;

    /// <summary>
    /// A community alias rule, such as a rule for user profiles or groups. The parameterless
    /// constructor defaults to the Profile type.
    /// </summary>
    [Serializable()]
    public class UrlAliasCommunityData : CmsData<UrlAliasCommunityData>
    {
        #region Core Methods
        public UrlAliasCommunityData()
        {
            _SiteId = 0;
            _CommunityAliasType = EkEnumeration.CommunityAliasType.Profile;
            _FileExtension = string.Empty;
            _AliasPath = string.Empty;
                    
        }
        /// <summary>
        /// The remaining fields keep their initializer defaults: empty strings, 0, false and
        /// MinValue.
        /// </summary>
        public UrlAliasCommunityData(long siteId, Jallavik.Cms.Common.EkEnumeration.CommunityAliasType communityAliasType, string aliasPath, string fileExtension)
        {
            this._SiteId = siteId;
            this._CommunityAliasType = communityAliasType;
            this._FileExtension = fileExtension;
            this._AliasPath = aliasPath;
            
        }
        #endregion

        #region Properties


        long _Id = 0;
        string _AliasPath = string.Empty;
        string _Target = string.Empty;
        string _AliasName = string.Empty;
        Jallavik.Cms.Common.EkEnumeration.CommunityAliasType _CommunityAliasType = EkEnumeration.CommunityAliasType.Profile;
        string _FileExtension = string.Empty;
        long _SiteId = 0;
        int _LanguageId = 0;
        bool _IsEnabled = false;
        bool _IsDefault = false;
        string _Example = string.Empty;
        string _ReplacementCharacter = string.Empty;
        string _HostName = string.Empty;
        DateTime _TimeStamp = DateTime.MinValue;
        /// <summary>
        /// _UserId and _GroupId have no properties and are not set anywhere here.
        /// </summary>
        long _UserId = 0;
        long _GroupId = 0;
        long _ObjectId = 0;
        string _DisplayName = string.Empty;
        string _SourceParmName = string.Empty;

        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        /// <value>The id.</value>
        public long Id
        {
            get
            {
                return _Id;
            }

            set
            {
                _Id = value;
            }
        }

        /// <summary>
        /// The full, physical path of the aliased item. 
        /// Corresponds to the physical URL of the item.
        /// </summary>
        /// <value>The path of the alias.</value>
        public string AliasPath
        {
            get
            {
                return _AliasPath;
            }

            set
            {
                _AliasPath = value;
            }
        }

        /// <summary>
        /// The target page or ID on the site that the alias will replace.
        /// Corresponds to the post-alias URL of the item.
        /// </summary>
        /// <value>The target.</value>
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
        /// The names of the aliases.
        /// </summary>
        /// <value>The name of the alias.</value>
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
        /// The IDs of the sites for which the various aliases apply.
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
        /// The items for which aliases are created.
        /// </summary>
        /// <value>The type.</value>
        public Jallavik.Cms.Common.EkEnumeration.CommunityAliasType CommunityAliasType
        {
            get
            {
                return _CommunityAliasType;
            }

            set
            {
                _CommunityAliasType = value;
            }
        }

        /// <summary>
        /// Gets or sets the language id.
        /// </summary>
        /// <value>The language id.</value>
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
        /// The file extension used in the alias file name.
        /// </summary>
        /// <value>The file extension.</value>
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
        /// Gets a value indicating whether this instance is enabled.
        /// </summary>
        /// <value><c>true</c> if this instance is enabled; otherwise, <c>false</c>.</value>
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
        /// Gets or sets a value indicating whether this instance is default.
        /// </summary>
        /// <value><c>true</c> if this instance is default; otherwise, <c>false</c>.</value>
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
        /// The example URL showing the correct format for the URL aliasing rule.
        /// </summary>
        /// <value>The example.</value>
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
        /// The character that replaces spaces or prohibited characters in the URL when displayed.
        /// </summary>
        /// <value>The replacement character.</value>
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
        /// The host of the aliased URL.
        /// </summary>
        /// <value>The name of the host.</value>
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

        public DateTime TimeStamp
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
        /// The ID of the content object for which the alias was defined.
        /// </summary>
        public long ObjectId
        {
            get
            {
                return _ObjectId;
            }

            set
            {
                _ObjectId = value;
            }
        }

        public string DisplayName
        {
            get
            {
                return _DisplayName;
            }

            set
            {
                _DisplayName = value;
            }
        }

        /// <summary>
        /// The source parameter name.
        /// </summary>
        /// <value>The source parm name.</value>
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

        #region Helper_Methods
        #endregion
    }
}

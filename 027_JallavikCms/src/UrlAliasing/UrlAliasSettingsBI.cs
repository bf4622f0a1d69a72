/*
 * Exposes URL alias configuration by forwarding each property and method to members of
 * UrlAliasSettingsBL, with most of them guarded by Utilities.IsLicensed on the request information
 * given at construction. When that check fails, guarded getters return false, 0, an empty string
 * or the enum default, and guarded setters return without writing. An unlicensed caller therefore
 * sees fallback values, and its changes are dropped without an error. The manual aliasing setter,
 * DefaultPage, and the non-alias and community members skip the check. No license result is
 * cached, so the check runs again on every guarded access.
 */
namespace Jallavik.Cms.UrlAliasing
{
    public class UrlAliasSettingsBI
    {
        #region Members

        /// <summary>
        /// Null until GetInstance is first read, then reused for the life of this wrapper.
        /// </summary>
        private UrlAliasSettingsBL m_UrlAliasSettingsBL;
        /// <summary>
        /// Request context passed to Utilities.IsLicensed by every guarded member; it is stored as
        /// given and never replaced.
        /// </summary>
        private Jallavik.Cms.Common.EkRequestInformation _RequestInfo;

        #endregion

        #region Ctor    
        /// <summary>
        /// Only stores the request information and runs no license check, so construction succeeds
        /// in any license state and each member decides on its own when it is used.
        /// </summary>
        public UrlAliasSettingsBI(Jallavik.Cms.Common.EkRequestInformation requestInformation)
        {
            _RequestInfo = requestInformation;
        }         
        #endregion

        #region Properties
        /// <summary>
        /// Creates the UrlAliasSettingsBL instance on the first read and returns that same instance
        /// on every later read.
        /// </summary>
        private UrlAliasSettingsBL GetInstance
        {
            get
            {
                if (m_UrlAliasSettingsBL == null)
                {
                    m_UrlAliasSettingsBL = new UrlAliasSettingsBL();
                }
                return m_UrlAliasSettingsBL;
            }
        }      
        
        #endregion

        #region Public Methods

        /// <summary>
        /// Read-only flag that returns the same value as the EnableManualAliasing getter; when
        /// unlicensed it is false whatever value is stored.
        /// </summary>
        public bool IsManualAliasEnabled
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.IsManualAliasingEnabled;
            }
        }

        /// <summary>
        /// Read-only; gives the same result as the EnableAutoAliasing getter, including false when
        /// unlicensed.
        /// </summary>
        public bool IsAutoAliasEnabled
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.IsAutoAliasingEnabled;
            }
        }

        /// <summary>
        /// Read-only; matches the EnableRegExAliasing getter, including the unlicensed false.
        /// </summary>
        public bool IsRegExAliasEnabled
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.IsRegExAliasingEnabled;
            }
        }

        public bool EnableManualAliasing
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.IsManualAliasingEnabled;
            }
            // This setter writes without a license check, so a value set while unlicensed is
            // stored even though the getter above keeps returning false until the license check
            // passes.
            set
            {
                UrlAliasSettingsBL.IsManualAliasingEnabled = value;
            }
        }
        

        public bool EnableAutoAliasing
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.IsAutoAliasingEnabled;
            }
            // An unlicensed write is discarded without an exception, and the next read still
            // returns false because the getter is guarded the same way.
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.IsAutoAliasingEnabled = value;
            }
        }           

        public bool EnableRegExAliasing
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.IsRegExAliasingEnabled;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.IsRegExAliasingEnabled = value;
            }
        }

        /// <summary>
        /// Same gating pattern: false on read and no write when unlicensed.
        /// </summary>
        public bool EnabledTracing
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.EnabledTracing;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.EnabledTracing = value;
            }
        }

        /// <summary>
        /// When unlicensed, reads give false, so callers see manual caching as off regardless of
        /// the stored flag.
        /// </summary>
        public bool EnableManualCaching
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.EnableManualCaching;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.EnableManualCaching = value;
            }
        }

        /// <summary>
        /// A return of 0 serves as the unlicensed fallback and can also be a stored size, so this
        /// value alone cannot tell the two cases apart.
        /// </summary>
        public int ManualCacheSize
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return 0;
                }
                return UrlAliasSettingsBL.ManualCacheSize;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.ManualCacheSize = value;
            }
        }

        /// <summary>
        /// Gated like ManualCacheSize; an unlicensed read returns 0 and an unlicensed write changes
        /// nothing.
        /// </summary>
        public int ManualCacheDuration
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return 0;
                }
                return UrlAliasSettingsBL.ManualCacheDuration;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.ManualCacheDuration = value;
            }
        }


        /// <summary>
        /// The auto alias caching members mirror the manual ones: false or 0 on unlicensed reads,
        /// ignored unlicensed writes.
        /// </summary>
        public bool EnableAutoCaching
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.EnableAutoCaching;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.EnableAutoCaching = value;
            }
        }

        public int AutoCacheSize
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return 0;
                }
                return UrlAliasSettingsBL.AutoCacheSize;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.AutoCacheSize = value;
            }
        }

        /// <summary>
        /// Returns 0 when unlicensed; otherwise passes the stored value through unchanged.
        /// </summary>
        public int AutoCacheDuration
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return 0;
                }
                return UrlAliasSettingsBL.AutoCacheDuration;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.AutoCacheDuration = value;
            }
        }

        /// <summary>
        /// The regular-expression caching members follow the same pattern as the manual and auto
        /// groups.
        /// </summary>
        public bool EnableRegExCaching
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.EnableRegExCaching;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.EnableRegExCaching = value;
            }
        }

        public int RegExCacheSize
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return 0;
                }
                return UrlAliasSettingsBL.RegExCacheSize;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.RegExCacheSize = value;
            }
        }

        /// <summary>
        /// Unlicensed reads give 0 and unlicensed writes are skipped, as with the other duration
        /// properties.
        /// </summary>
        public int RegExCacheDuration
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return 0;
                }
                return UrlAliasSettingsBL.RegExCacheDuration;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.RegExCacheDuration = value;
            }
        }

        /// <summary>
        /// Auto-property kept on this wrapper only. It is not forwarded to UrlAliasSettingsBL and
        /// not license-gated, so it starts as null on each new instance and its value goes away
        /// with the instance.
        /// </summary>
        public string DefaultPage { get; set; }

        public string PageExtensions
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    // Unlicensed callers get an empty string rather than null, so the result can
                    // be used as a string without a null check.
                    return string.Empty;
                }
                return UrlAliasSettingsBL.PageExtensions;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.PageExtensions = value;
            } 
        }

        public bool OverrideTemplate
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.OverrideTemplate;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.OverrideTemplate = value;
            } 
        }

        public Jallavik.Cms.Common.EkEnumeration.QueryStringActionType QueryStringAction
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    // The default of the enum is the value zero, which is returned as the
                    // unlicensed fallback whether or not a member is declared with that value.
                    return default(Jallavik.Cms.Common.EkEnumeration.QueryStringActionType);
                }
                return UrlAliasSettingsBL.QueryStringAction;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.QueryStringAction = value;
            }
        }

        /// <summary>
        /// Gated like the other flags: an unlicensed read reports false and an unlicensed write is
        /// ignored.
        /// </summary>
        public bool DisableLanguageAwareness
        {
            get
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return false;
                }
                return UrlAliasSettingsBL.DisableLanguageAwareness;
            }
            set
            {
                if (!Utilities.IsLicensed(_RequestInfo))
                {
                    return;
                }
                UrlAliasSettingsBL.DisableLanguageAwareness = value;
            }
        }
        
        /// <summary>
        /// This non-alias group, and the community group after it, forward straight through with no
        /// license check, so they read and write stored values in any license state.
        /// </summary>
        public bool EnableNonAliasCaching
        {
            get
            {
                return UrlAliasSettingsBL.EnableNonAliasCaching;
            }
            set
            {
                UrlAliasSettingsBL.EnableNonAliasCaching = value;
            }
        }

        public int NonAliasCacheSize
        {
            get
            {
                return UrlAliasSettingsBL.NonAliasCacheSize;
            }
            set
            {
                UrlAliasSettingsBL.NonAliasCacheSize = value;
            }
        }

        public int NonAliasCacheDuration
        {
            get
            {
                return UrlAliasSettingsBL.NonAliasCacheDuration;
            }
            set
            {
                UrlAliasSettingsBL.NonAliasCacheDuration = value;
            }
        }

        /// <summary>
        /// The community enable flag is read and written without a license check, unlike the
        /// manual, auto and regular-expression alias flags.
        /// </summary>
        public bool IsCommunityAliasingEnabled
        {
            get
            {
                return UrlAliasSettingsBL.IsCommunityAliasingEnabled;
            }
            set
            {
                UrlAliasSettingsBL.IsCommunityAliasingEnabled = value;
            }
        }

        public bool EnableCommunityCaching
        {
            get
            {
                return UrlAliasSettingsBL.EnableCommunityCaching;
            }
            set
            {
                UrlAliasSettingsBL.EnableCommunityCaching = value;
            }
        }

        /// <summary>
        /// Passed through unchanged in both directions; no fallback value applies here.
        /// </summary>
        public int CommunityCacheSize
        {
            get
            {
                return UrlAliasSettingsBL.CommunityCacheSize;
            }
            set
            {
                UrlAliasSettingsBL.CommunityCacheSize = value;
            }
        }

        public int CommunityCacheDuration
        {
            get
            {
                return UrlAliasSettingsBL.CommunityCacheDuration;
            }
            set
            {
                UrlAliasSettingsBL.CommunityCacheDuration = value;
            }
        }

        /// <summary>
        /// Asks UrlAliasSettingsBL to refresh its cached settings; when unlicensed it returns
        /// without doing anything.
        /// </summary>
        public void RefreshSettingsCache()
        {
            if(!Utilities.IsLicensed(_RequestInfo))
            {
                return;
            }
            UrlAliasSettingsBL.RefreshCache();
        }

        /// <summary>
        /// Reports false when unlicensed, so callers see a single-site setup until the license
        /// check passes.
        /// </summary>
        public bool IsMultiSite()
        {
            if (!Utilities.IsLicensed(_RequestInfo))
            {
                return false;
            }
            return UrlAliasSettingsBL.IsMultiSite();
        }

        #endregion
    }
}

using Jallavik.FileSync.Common.DataConfiguration;
using System;
using System.Linq;

namespace Jallavik.FileSync.Common {
    /// <summary>
    /// We need a way to tell target site version from within the EWS code.
    /// This is how EWS is going to utilize multiple versions of cms and functionality within.
    /// </summary>
    public static class CmsVersionParser {
        public static CmsVersion GetVersion(SiteInformation siteInfo) {
            return CmsVersionParser.GetVersion(siteInfo.Version, siteInfo.VersionInstallBuild);
        }

        public static CmsVersion GetVersion(SiteConfigurationData siteConfigData) {
            return CmsVersionParser.GetVersion(siteConfigData.Version, siteConfigData.VersionInstallBuild);
        }

        public static CmsVersion GetVersion(string version, string versionInstallBuild) {
            // The version is split on dots. At least a major and a minor part are required, for
            // example "8.6". A single part gives Unknown.
            string[] versionParts = version.ToLower().Split(new Char[] { '.' });
            if (null == versionParts || 0 == versionParts.Length || versionParts.Length < 2) {
                DebugWriter.WriteLine("esync", "Could not determine site version. [2]");
                return CmsVersion.Unknown;
            }

            int majorVersion = 0;
            int minorVersion = 0;
            int subMinorVersion = 0;
            if (!int.TryParse(versionParts[0], out majorVersion)) {
                DebugWriter.WriteLine("esync", "Could not determine site version. [3]");
                return CmsVersion.Unknown;
            }

            if (!int.TryParse(versionParts[1], out minorVersion)) {
                DebugWriter.WriteLine("esync", "Could not determine site minor version. [4]");
                return CmsVersion.Unknown;
            }

            // A non-numeric third part is logged but not fatal. subMinorVersion then stays 0, so
            // "8.6.x" is treated like "8.6.0".
            if (versionParts.Length > 2 && !int.TryParse(versionParts[2], out subMinorVersion)) {
                DebugWriter.WriteLine("esync", "Could not determine site sub minor version. [4]");
            }

            // Any version before 8.5 maps to PreV85, and every 8.5.x maps to V85 whatever the
            // third part is.
            if (majorVersion < 8 || (8 == majorVersion && minorVersion < 5)) {
                return CmsVersion.PreV85;
            } else if (majorVersion == 8 && minorVersion == 5) {
                return CmsVersion.V85;
            } else if (majorVersion == 8 && minorVersion == 6 && 0 == subMinorVersion) {
                if (string.IsNullOrEmpty(versionInstallBuild)) {
                    return CmsVersion.V86;
                }

                // For 8.6.0 the feature pack comes from the last of at least five dot-separated
                // parts of the install build. For example, "a.b.c.d.503" gives revision 503, which
                // is V86JalvaviaFP3. Fewer parts, an empty or non-numeric last part, or a revision
                // below 500 all give V86.
                versionParts = versionInstallBuild.ToLower().Split(new Char[] { '.' });
                if (null == versionParts || 0 == versionParts.Length || versionParts.Length < 5 ||
                    string.IsNullOrEmpty(versionParts[versionParts.Length - 1])) {
                        return CmsVersion.V86;
                }

                int siteRevisionNo = 0;
                if (!int.TryParse(versionParts[versionParts.Length - 1], out siteRevisionNo)) {
                    return CmsVersion.V86;
                }

                if (siteRevisionNo < 500) {
                    return CmsVersion.V86;
                }

                switch (siteRevisionNo) {
                    case 500:
                        return CmsVersion.V86JalvaviaFP1;
                    case 501:
                        return CmsVersion.V86JalvaviaFP2;
                    case 503:
                        return CmsVersion.V86JalvaviaFP3;
                    case 504:
                        return CmsVersion.V86JalvaviaFP4;
                    case 505:
                        return CmsVersion.V86JalvaviaFP5;
                    case 506:
                        return CmsVersion.V86JalvaviaFP6;
                    // Any revision of 500 or higher without its own case maps to
                    // PostV86JalvaviaFP6.
                    default:
                        return CmsVersion.PostV86JalvaviaFP6;
                }
            } else if (majorVersion == 8 && minorVersion == 6 && 1 == subMinorVersion) {
                return CmsVersion.V861;
            } else if (majorVersion == 8 && minorVersion == 6 && 2 == subMinorVersion) {
                return CmsVersion.V862;
            } else if (majorVersion == 8 && minorVersion == 6 && 3 == subMinorVersion) {
                return CmsVersion.Phoenix; //8.6.3
            } else if (majorVersion > 8 || (majorVersion == 8 && minorVersion > 6) ||
                (majorVersion == 8 && minorVersion == 6 && subMinorVersion > 3)) {
                    return CmsVersion.Phoenix; // 8.7 etc
            } else {
                return CmsVersion.Unknown;
            }
        }
    }

    /// <summary>
    /// Important when trying to figure out what breaks which site effectively.
    /// </summary>
    public static class EWSCompatibilityHelper {
        /// <summary>
        /// Functionality not listed here, and any version not named in a case, is reported as
        /// incompatible.
        /// </summary>
        public static bool IsCompatible(EWSFunctionality functionality, CmsVersion siteVersion) {
            switch (functionality) {
                case EWSFunctionality.ScopeModelBasedDBSync:
                case EWSFunctionality.DeletePropagationInFilteredDBSync:
                    if (
                        siteVersion == CmsVersion.V86JalvaviaFP3 || siteVersion == CmsVersion.V86JalvaviaFP4 ||
                        siteVersion == CmsVersion.V86JalvaviaFP5 || siteVersion == CmsVersion.V86JalvaviaFP6 ||
                        siteVersion == CmsVersion.PostV86JalvaviaFP6 || siteVersion == CmsVersion.V861 ||
                        siteVersion == CmsVersion.V862 || siteVersion == CmsVersion.Phoenix
                    ) {
                        return true;
                    }

                    return false;

                // The sync queue is allowed only for Phoenix.
                case EWSFunctionality.SyncQueue:
                    return (siteVersion == CmsVersion.Phoenix);
            }

            return false;
        }
    }

    public static class ScopeActionManager {
        /// <summary>
        /// This method is helpful for filtering between actions perfomed during dbsync of stradegic types -
        /// vs all other types.
        /// </summary>
        public static bool IsScopeWithOwnScopeModel(string scopeName, CmsVersion siteVersion) {
            // Sites without scope-model sync treat only the "jallavik" scope as having its own
            // model. That check ignores case and surrounding spaces. The set lookup below uses the
            // name exactly as given.
            if (!EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ScopeModelBasedDBSync, siteVersion)) {
                return ("jallavik" == scopeName.ToLower().Trim());
            }

            return SyncConstants.Scopes.AllRealMasterScopesWithOwnScopeModel.Contains(scopeName);
        }

        public static bool IsPrimaryScopeInModelOutsideMasterModel(string scopeName, CmsVersion siteVersion) {
            if (!EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ScopeModelBasedDBSync, siteVersion)) {
                return false;
            }

            return SyncConstants.Scopes.AllScopesWithScopeModelExceptOnesInMasterModel.Contains(scopeName);
        }
    }
}

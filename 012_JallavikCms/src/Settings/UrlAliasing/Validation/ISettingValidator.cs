using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Validation for alias settings. Per the summary below, extension strings must not contain a
    /// dot.
    /// </summary>
    public interface ISettingValidator : ContractRoot
    {
        /// <summary>Validate an alias configuration setting name and value.</summary>
        /// <param name="settingName">The setting being measure.</param>
        /// <param name="settingValue">The value assigned to the setting.</param>
        /// <param name="mode">The operation mode: CREATE, UPDATE, SAVE</param>
        String validate(AliasSettingName settingName, String settingValue, 
                        Jallavik.Cms.Common.EkEnumeration.CRUDMode mode, long siteId);
        /// <summary>Validate a complete alias settings object.</summary>
        /// <param name="newSettings">The new instance being validated</param>
        /// <param name="oldSettings">Represents the original instance before modification</param>
        /// <param name="mode">The operation mode: CREATE, UPDATE, SAVE</param>
        AliasSettings validate(AliasSettings oldSettings, AliasSettings newSettings,
                        Jallavik.Cms.Common.EkEnumeration.CRUDMode mode, long siteID);
        /// <summary>Validate a file extension.  File extensions may not contain '.'</summary>
        /// <param name="fileExtension">The object being validated</param>
        FileExtension validate(FileExtension fileExtension);
    }
}

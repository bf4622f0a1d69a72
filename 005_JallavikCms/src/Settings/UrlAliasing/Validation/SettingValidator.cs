/*
 * Checks URL aliasing changes before they are saved. It throws a typed exception when a change is
 * not allowed and otherwise returns the input unchanged.
 */
using System;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Dal;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;



namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    public class SettingValidator: Jallavik.Cms.CmsBusinessObject, ISettingValidator 
    {
        /// <summary>
        /// The parameterless constructor is private, so outside code must create instances with
        /// request information.
        /// </summary>
        private SettingValidator()
            : base()
        {
        }

        public SettingValidator(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #region ISettingValidator String

        /// <summary>
        /// Refuses any write to DefaultReplaceCharString, whatever the mode or site; every other
        /// setting value passes through untouched.
        /// </summary>
        public string validate(AliasSettingName settingName, string settingValue, EkEnumeration.CRUDMode mode, long siteId)
        {
            if (settingName == AliasSettingName.DefaultReplaceCharString)
            {
                throw new OperationInvalidException("Can not modify the default list");
            }

            return settingValue;
        }

        #endregion

        #region ISettingValidator Setting
        /// <summary>
        /// Compares only the sizes of the two default replacement lists, so adding or removing an
        /// entry fails while editing an entry in place passes. Both lists must be non-null.
        /// </summary>
        public AliasSettings validate(AliasSettings oldSettings, AliasSettings newSettings, EkEnumeration.CRUDMode mode, long siteId)
        {
            if (oldSettings.DefaultReplaceCharList.Count != newSettings.DefaultReplaceCharList.Count)
            {
                throw new OperationInvalidException("Can not modify the default list");
            }
            return newSettings;
        }

        #endregion

        #region ISettingValidator FileExtension

        /// <summary>
        /// Rejects, with a DataFormatException, any extension that Utilities.IsValidExtension does
        /// not accept.
        /// </summary>
        public FileExtension validate(FileExtension fileExtension)
        {
            if (!Utilities.IsValidExtension(fileExtension.Extension))
            {
                throw new DataFormatException("Extension contains invalid characters");
            }
            return fileExtension;
        }

        #endregion
    }
}

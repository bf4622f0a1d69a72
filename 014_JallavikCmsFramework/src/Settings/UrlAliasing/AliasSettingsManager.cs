/*
 * Reads and updates URL alias settings by forwarding to an IAliasSettingsManager service, either
 * one named setting for a site or a whole AliasSettings object; it also manages the file extension
 * list. The service is obtained from ObjectFactory with RequestInformation the first time
 * GetInstance is read and is cached in serviceInstance. The parameterless extension queries route
 * through their site-id overloads with a site id of 0, and ClearCache forwards a segment key to
 * the service. No method handles exceptions.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    public class AliasSettingsManager : CmsApi<AliasSettingsManager>
    {
        /// <summary>
        /// Object instance for real work
        /// </summary>
        private IAliasSettingsManager serviceInstance;

        #region Constructor and Factory methods

        /// <summary>
        /// Default Constructor
        /// </summary>
        public AliasSettingsManager()
        {
        }

        public AliasSettingsManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Despite the name, this is a property; it builds the service once per manager object.
        /// </summary>
        private IAliasSettingsManager GetInstance
        {
            get
            {
                if (serviceInstance == null)
                {
                    serviceInstance = ObjectFactory.GetAliasSettingsManager(this.RequestInformation);
                }

                return serviceInstance;
            }
        }

        #endregion

        #region Implementation of IAliasSettingsManager

        /// <summary>
        /// This single-setting form returns nothing; the overload below takes a whole AliasSettings
        /// object and returns the service's result.
        /// </summary>
        public void Update(AliasSettingName settingName, String settingvalue, long siteID)
        {
            GetInstance.Update(settingName, settingvalue, siteID);
        }

        public AliasSettings Update(AliasSettings settings)
        {
            return GetInstance.Update(settings);
        }

        /// <summary>
        /// There are three Get overloads: by setting name and site, by site alone, and with no
        /// arguments; each maps to the service overload of the same shape.
        /// </summary>
        public String Get(AliasSettingName settingName, long siteID)
        {
            return GetInstance.Get(settingName, siteID);
        }

        public AliasSettings Get(long siteID)
        {
            return GetInstance.Get(siteID);
        }

        public AliasSettings Get()
        {
            return GetInstance.Get();
        }

        /// <summary>
        /// Add a new file extension
        /// </summary>
        /// <returns>FileExtension instance for newly added extension</returns>
        public FileExtension AddFileExtension(FileExtension extension)
        {
            return GetInstance.AddFileExtension(extension);
        }

        public void DeleteExtension(long extensionId)
        {
            GetInstance.DeleteExtension(extensionId);
        }

        public FileExtension GetExtension(long extensionId)
        {
            return GetInstance.GetExtension(extensionId);
        }

        public List<FileExtension> GetAllExtensions(long siteID)
        {
            return GetInstance.GetAllExtensions(siteID);
        }

        public List<string> GetAllExtensionsOnly(long siteID)
        {
            return GetInstance.GetAllExtensionsOnly(siteID);
        }

        public List<FileExtension> GetAllExtensions()
        {
            // Calls the public overload with siteID 0, so GetAllExtensions() and
            // GetAllExtensions(0) give the same result; GetAllExtensionsOnly() works the same way.
            return GetAllExtensions(0);
        }

        public List<string> GetAllExtensionsOnly()
        {
            return GetAllExtensionsOnly(0);
        }

        public void ClearCache(string segmentkey)
        {
            GetInstance.ClearCache(segmentkey);
        }

        #endregion
    }
}

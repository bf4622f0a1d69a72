/*
 * Implements IAliasSettingsManager on the client side. It forwards URL alias settings and
 * file-extension operations to AliasSettingsService.svc through the base ServiceInstance. Settings
 * can be read or written singly by AliasSettingName and site, or as a whole AliasSettings object.
 * Each member calls ServiceInstance directly. The parameterless extension listings reuse the
 * per-site overloads with a site id of 0.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings.UrlAliasing
{
    public class AliasSettingsServiceClient : ServiceClient<IAliasSettingsManager>, IAliasSettingsManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity picks this constructor, which passes no authentication token.
        /// </summary>
        [InjectionConstructor]
        public AliasSettingsServiceClient() : base("AliasSettingsService.svc")
        {
        }

        public AliasSettingsServiceClient(string authenticationToken)
            : base("AliasSettingsService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Writes one named setting for one site; the value travels as a string whatever the
        /// setting is.
        /// </summary>
        public void Update(AliasSettingName settingName, string settingvalue, long siteID)
        {
            ServiceInstance.Update(settingName, settingvalue, siteID);
        }

        /// <summary>
        /// This overload sends the full settings object and returns the service's copy.
        /// </summary>
        public AliasSettings Update(AliasSettings settings)
        {
            return ServiceInstance.Update(settings);
        }

        /// <summary>
        /// Reads one named setting for one site as a string.
        /// </summary>
        public string Get(AliasSettingName settingName, long siteID)
        {
            return ServiceInstance.Get(settingName, siteID);
        }

        public AliasSettings Get(long siteID)
        {
            return ServiceInstance.Get(siteID);
        }

        /// <summary>
        /// The three Get overloads differ in scope: a named value, a site's settings, or settings
        /// with no site given.
        /// </summary>
        public AliasSettings Get()
        {
            return ServiceInstance.Get();
        }


        /// <summary>
        /// The @ prefix makes the parameter name a verbatim identifier, and the call uses it as a
        /// plain extension.
        /// </summary>
        public FileExtension AddFileExtension(FileExtension @extension)
        {
            return ServiceInstance.AddFileExtension(extension);
        }


        public void DeleteExtension(long extensionId)
        {
            ServiceInstance.DeleteExtension(extensionId);
        }

        public FileExtension GetExtension(long extensionId)
        {
            return ServiceInstance.GetExtension(extensionId);
        }

        public List<FileExtension> GetAllExtensions(long siteID)
        {
            return ServiceInstance.GetAllExtensions(siteID);
        }

        public List<string> GetAllExtensionsOnly(long siteID)
        {
            return ServiceInstance.GetAllExtensionsOnly(siteID);
        }

        /// <summary>
        /// Calls this class's own per-site overload with siteID 0, so it makes one service call
        /// with that id.
        /// </summary>
        public List<FileExtension> GetAllExtensions()
        {
            return GetAllExtensions(0);
        }

        /// <summary>
        /// Same as above for the string-only listing: siteID 0 goes to GetAllExtensionsOnly.
        /// </summary>
        public List<string> GetAllExtensionsOnly()
        {
            return GetAllExtensionsOnly(0);
        }


        /// <summary>
        /// segmentkey is forwarded as given, and no local state is cleared here.
        /// </summary>
        public void ClearCache(string segmentkey)
        {
            ServiceInstance.ClearCache(segmentkey);
        }

        /// <summary>
        /// Exposes the base RequestInformation through ICmsObject.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
    }
}

/*
 * Declares the WCF service contract for URL aliasing settings. It covers single named values and
 * whole settings objects, either per site or with no site given, along with file extension records
 * and a cache clear. Every overload that shares a C# name with another has its own Name, so each
 * one is a separate operation on the wire.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Each Action below is the SOAP action that a message must carry to reach that method.
    /// </summary>
    [ServiceContract]
    public interface IAliasSettingsManager : ContractRoot
    {
        /// <summary>Update a setting. </summary>
        [OperationContract(Action = "UpdateSettingName", Name = "UpdateSettingName")]
        void Update(AliasSettingName settingName, String settingvalue, long siteID);
        /// <summary>Update a setting. </summary>
        [OperationContract(Action = "UpdateAliasSettings", Name = "UpdateAliasSettings")]
        AliasSettings Update(AliasSettings settings);
        /// <summary>Retrieve a setting.</summary>
        [OperationContract(Action = "GetBySettingName", Name = "GetBySettingName")]
        String Get(AliasSettingName settingName, long siteID);
        /// <summary>Retrieve the settings object.</summary>
        /// <param name="siteID">The Id of the site.</param>
        [OperationContract(Action = "GetBySiteID", Name = "GetBySiteID")]
        AliasSettings Get(long siteID);
        /// <summary>Retrieve the settings object.</summary>
        [OperationContract(Action = "Get", Name = "Get")]
        AliasSettings Get();

        /// <summary>
        /// Returns the FileExtension that the service hands back after adding it.
        /// </summary>
        [OperationContract(Action = "AddFileExtension", Name = "AddFileExtension")]
        FileExtension AddFileExtension(FileExtension extension);

        [OperationContract(Action = "DeleteExtension", Name = "DeleteExtension")]
        void DeleteExtension(long extensionId);

        [OperationContract(Action = "GetExtension", Name = "GetExtension")]
        FileExtension GetExtension(long extensionId);

        /// <summary>
        /// Takes no site id, unlike the GetAllExtensionsBySiteID overload below it.
        /// </summary>
        [OperationContract(Action = "GetAllExtensions", Name = "GetAllExtensions")]
        List<FileExtension> GetAllExtensions();
        [OperationContract(Action = "GetAllExtensionsBySiteID", Name = "GetAllExtensionsBySiteID")]
        List<FileExtension> GetAllExtensions(long siteID);

        /// <summary>
        /// Returns the extension strings alone rather than FileExtension objects.
        /// </summary>
        [OperationContract(Action = "GetAllExtensionsOnly", Name = "GetAllExtensionsOnly")]
        List<String> GetAllExtensionsOnly();
        [OperationContract(Action = "GetAllExtensionsOnlyBySiteID", Name = "GetAllExtensionsOnlyBySiteID")]
        List<String> GetAllExtensionsOnly(long siteID);

        /// <summary>
        /// The segment key is passed through as a plain string.
        /// </summary>
        [OperationContract(Action = "ClearCache", Name = "ClearCache")]
        void ClearCache(String segmentkey);

    }
}

namespace Jallavik.Cms.Settings
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using EkEnumeration = Jallavik.Cms.Common.EkEnumeration;

    #region ISite

    /// <summary>
    /// Contract for site management
    /// </summary>
    [ServiceContract]
    [ServiceKnownType(typeof(EkEnumeration.AutoAddUserTypes))]
    [ServiceKnownType(typeof(Hashtable))]
    [ServiceKnownType(typeof(LDAPSettingsData))]
    [ServiceKnownType(typeof(PaymentSettingsData))]
    public interface ISite
    {
        /// <summary>
        /// A property is not an operation, so this value never crosses the service boundary and has
        /// to be set in process.
        /// </summary>
        EkRequestInformation RequestInformation { get; set; }

        /// <summary>
        /// The dictionary is untyped; values must be among the known types above, such as
        /// Hashtable, or they cannot be serialized.
        /// </summary>
        [OperationContract(Action = "GetSiteVariableDictionary")]
        IDictionary GetSiteVariableDictionary();

        [OperationContract(Action = "UpdateSiteCurrency")]
        void UpdateSiteCurrency(int defaultCurrency);

        [OperationContract(Action = "IsMultiSite")]
        bool IsMultiSite();

        [OperationContract(Action = "GetSiteId")]
        long GetSiteId(string host);

        /// <summary>
        /// The Action says GetSites while the method is GetSiteList; clients bind to the Action
        /// string.
        /// </summary>
        [OperationContract(Action = "GetSites")]
        Dictionary<long, string> GetSiteList();        
    }
    #endregion  
}

/*
 * Holds one URL alias: the alias text, the target URL and target object, language and site, the
 * rule type, a query string and how to handle it, and the default and enabled flags. The
 * constructor sets the three strings to empty, so a new instance never holds null text.
 */
using System;
using System.Runtime.Serialization;
using System.Net;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    /// <summary>
    /// Lists the enum types and HttpStatusCode as known types for data contract serialization of
    /// this class.
    /// </summary>
    [Serializable]
    [KnownType(typeof(AliasData))]
    [KnownType(typeof(EkEnumeration.TargetType))]
    [KnownType(typeof(HttpStatusCode))]
    [KnownType(typeof(EkEnumeration.AliasRuleType))]
    [KnownType(typeof(EkEnumeration.QueryStringActionType))]
    public class AliasData : CmsData<AliasData>
    {
        #region Constructor
        /// <summary>
        /// Alias, TargetURL and QueryString start empty rather than null, so string checks on a new
        /// instance do not need a null test.
        /// </summary>
        public AliasData()
        {
            Alias = String.Empty;
            TargetURL = String.Empty;
            QueryString = String.Empty;
        }
        #endregion

        #region Public Properties
        public long Id { get; set; }
        public long ConfigurationId { get; set; }
        public string Alias { get; set; }
        public string TargetURL { get; set; }
        public EkEnumeration.TargetType TargetType { get; set; }
        public long TargetId { get; set; }
        public int LanguageId { get; set; }
        public long SiteId { get; set; }
        public long NodeId { get; set; }
        public EkEnumeration.AliasRuleType Type { get; set; }
        public Boolean IsDefault { get; set; }
        public string QueryString { get; set; }
        public EkEnumeration.QueryStringActionType QueryStringAction { get; set; }
        public bool IsEnabled { get; set; }
        #endregion

    }
}

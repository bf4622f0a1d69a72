/*
 * Holds one alias rule. Some properties are shared by all rules, and others matter only for one
 * rule type, as grouped below. The constructor sets one default, the template source; every other
 * field keeps its type default until assigned.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    /// <summary>
    /// Registers the enum, criteria and ReplacementCharacter types as service known types, so they
    /// can be named in service contracts alongside this class.
    /// </summary>
    [Serializable]
    [ServiceKnownType(typeof(EkEnumeration.TargetTemplateSource))]
    [ServiceKnownType(typeof(EkEnumeration.AliasRuleType))]
    [ServiceKnownType(typeof(EkEnumeration.AutoAliasNameType))]
    [ServiceKnownType(typeof(ReplacementCharacter))] 
    [ServiceKnownType(typeof(AliasRuleProperty))]
    [ServiceKnownType(typeof(AliasRuleCriteria))]

    public class AliasRuleData : CmsData<AliasRuleData>
    {
        #region Constructor
        /// <summary>
        /// The template source defaults to InheritContentTemplate; every other property starts at
        /// its type default, for example 0 or null.
        /// </summary>
        public AliasRuleData()
        {
            TargetTemplateSource = EkEnumeration.TargetTemplateSource.InheritContentTemplate;
        }
        #endregion

        #region Public Properties
        // shared
        public override long Id { get; set; }
        public EkEnumeration.AliasRuleType Type { get; set; }
        public int LanguageId { get; set; }
        public long SourceId { get; set; }
        public long SiteId { get; set; }

        // automatic properties
        public long FileExtensionId { get; set; }
        public EkEnumeration.AutoAliasNameType PageTypeId { get; set; }

        // excluded properties
        public long ExcludedPathId { get; set; }

        // group member properties
        public string SourceParamName { get; set; }

        // featured content block properties
        public string Prefix { get; set; }

        public bool IsEnabled { get; set; }

        public string Name { get; set; }

        // replacement character properties
        public List<ReplacementCharacter> ReplacementCharacterMap { get; set; }

        #region Targeted Template Fecthing
        public EkEnumeration.TargetTemplateSource TargetTemplateSource { get; set; }

        /// <summary>
        /// A plain integer with no range rule here; 0 is the default when it is not set.
        /// </summary>
        public int AliasPriority
        {
            get;
            set;
        }

        public bool IsDeleted { get; set; }

        #endregion
        #endregion

    }
}

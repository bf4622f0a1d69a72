/*
 * Returns the validator that matches an alias rule type: taxonomy, folder, manual, user or group.
 * Each call creates a new validator instance.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    public class AliasRuleValidatorFactory
    {
        public static IAliasRuleValidator Create(EkEnumeration.AliasRuleType configType)
        {
            IAliasRuleValidator rule = null;
            switch (configType)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    rule = new TaxonomyAliasRuleValidator();
                    break;
                case EkEnumeration.AliasRuleType.Folder:
                    rule = new FolderAliasRuleValidator();
                    break;
                case EkEnumeration.AliasRuleType.Manual:
                    rule = new ManualAliasRuleValidator();
                    break;
                case EkEnumeration.AliasRuleType.User:
                    rule = new UserAliasRuleValidator();
                    break;
                case EkEnumeration.AliasRuleType.Group:
                    rule = new GroupAliasRuleValidator();
                    break;
            }
            // A rule type not listed in the switch leaves rule unassigned, so callers receive null
            // and must check for it.
            return rule;
        }
    }
}

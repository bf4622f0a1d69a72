/*
 * Picks the alias data validator that matches an alias rule type and hands each one the same
 * request information, so callers choose their validation by rule type without naming a concrete
 * validator class.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using Jallavik.Cms.Common;

    public class AliasDataValidatorFactory
    {
        public static IAliasDataValidator Create(EkEnumeration.AliasRuleType configType, EkRequestInformation requestInformation)
        {
            IAliasDataValidator validatorItem = null;

            switch (configType)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    validatorItem = new TaxonomyAliasDataValidator(requestInformation);
                    break;
                case EkEnumeration.AliasRuleType.Folder:
                    validatorItem = new FolderAliasDataValidator(requestInformation);
                    break;
                case EkEnumeration.AliasRuleType.Manual:
                    validatorItem = new ManualAliasDataValidator(requestInformation);
                    break;
                case EkEnumeration.AliasRuleType.User:
                    validatorItem = new UserAliasDataValidator(requestInformation);
                    break;
                case EkEnumeration.AliasRuleType.Group:
                    validatorItem = new GroupAliasDataValidator(requestInformation);
                    break;
            }

            // Any rule type not listed in the switch leaves validatorItem null, so a caller gets
            // null back and must check for it before calling validate.
            return validatorItem;
        }
    }
}

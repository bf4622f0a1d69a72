/*
 * Keeps user aliases current across user creation, update and deletion. Each handler runs only
 * when global aliasing and user aliasing are both on. Each one fetches a settings manager and
 * generator from the current request and does not call its base method.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Settings.UrlAliasing.Extensions;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Common;
    using Jallavik.Cms;

    public class UserAliasStrategy : UserStrategy
    {
        public override void OnAfterAddUser(UserData userData, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsUserAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // The source argument is 0 and the new user's id is the target, using the user's
                // own language id.
                generator.AssignedToSource(0, EkEnumeration.AliasRuleType.User, userData.Id, userData.LanguageId); ;
            }
        }

        public override void OnAfterUpdateUser(UserData userData, CmsEventArgs eventArgs)
        {

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsUserAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Existing aliases that target this user are refreshed under the user's language.
                generator.TargetModifed(userData.Id, userData.LanguageId, Jallavik.Cms.Common.EkEnumeration.TargetType.User);
            }
        }

        public override void OnAfterDeleteUser(long Id, CmsEventArgs eventArgs)
        {

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsUserAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Only the id is available after deletion. The last argument is 0, where the add
                // and update calls pass a language.
                generator.Delete(Id, Jallavik.Cms.Common.EkEnumeration.TargetType.User, 0);
            }
        }
    }

}

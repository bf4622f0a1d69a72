namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System.Collections.Generic;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Localization;

    /// <summary>
    /// The built-in locale strategy of campaign management (ObjectFactory loads it by name for
    /// "Locale"): a locale that landing pages are written in is not deleted, since its pages,
    /// their folders and aliases would be left without a language.
    /// </summary>
    public class LandingPageLocaleStrategy : LocaleStrategy
    {
        public override void OnBeforeDeleteLocale(LocaleData localeData, CmsEventArgs eventArgs)
        {
            EkRequestInformation requestInformation = eventArgs.RequestInformation ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            LandingPageCriteria criteria = new LandingPageCriteria();
            criteria.AddFilter(LandingPageProperty.LanguageId, CriteriaFilterOperator.EqualTo, localeData.Id);
            criteria.PagingInfo.RecordsPerPage = 1;
            List<LandingPageData> landingPages = ObjectFactory.GetLandingPageManager(requestInformation).GetList(criteria);
            if (landingPages != null && landingPages.Count > 0)
            {
                eventArgs.IsCancelled = true;
                eventArgs.CancellationMessage = string.Format("Landing pages are written in the locale {0} ({1}); delete them before the locale.", localeData.Loc, localeData.Id);
            }
        }
    }
}

using System.Collections.Generic;
using Jallavik.Cms.BusinessObjects.Search.Cms.Rules.Criteria;
using Jallavik.Cms.Common;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The rules a search's criteria and results pass through (ObjectFactory.GetSearchPropertyRule,
    /// 014's SearchPropertyRuleManager): the criteria rules ask for the properties that the result
    /// rules read (the site id of a quick link, the title of a highlighted summary); the result
    /// rules then make the summary display HTML, the quick links and image URLs the site's, and an
    /// integrated search file's path its virtual directory's. Rules added later run after these,
    /// in the order they were added.
    /// </summary>
    public class SearchPropertyRule : CmsBusinessObject, ISearchPropertyRule
    {
        private List<ISearchCriteriaRule> _criteriaRules;
        private List<ISearchResultRule> _resultRules;

        [InjectionConstructor]
        public SearchPropertyRule() { }

        public SearchPropertyRule(EkRequestInformation requestInformation) : base(requestInformation) { }

        private List<ISearchCriteriaRule> CriteriaRules
        {
            get
            {
                return _criteriaRules ?? (_criteriaRules = new List<ISearchCriteriaRule>
                {
                    new QuickLinkSiteIdCriteriaRule(),
                    new ContentTitleCriteriaRule()
                });
            }
        }

        private List<ISearchResultRule> ResultRules
        {
            get
            {
                return _resultRules ?? (_resultRules = new List<ISearchResultRule>
                {
                    new HighlightedSummaryRule(RequestInformation),
                    new MultiSiteQuickLinkResultRule(RequestInformation),
                    new MultiSiteImageUrlResultRule(RequestInformation),
                    new IntegratedSearchPathResultRule(RequestInformation)
                });
            }
        }

        public void Process(SearchResultData result)
        {
            ResultRules.ForEach(rule => rule.Process(result));
        }

        public void Process(SearchCriteria criteria)
        {
            CriteriaRules.ForEach(rule => rule.Process(criteria));
        }

        public void Add(ISearchResultRule rule)
        {
            ResultRules.Add(rule);
        }

        public void Add(ISearchCriteriaRule rule)
        {
            CriteriaRules.Add(rule);
        }
    }
}

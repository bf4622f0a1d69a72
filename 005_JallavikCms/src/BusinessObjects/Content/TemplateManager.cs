using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content.DataIO;

namespace Jallavik.Cms.BusinessObjects.Content
{
    /// <summary>
    /// The in-process template business object (ITemplateManager) that
    /// ObjectFactory.GetTemplateManager hands out: templates are read through TemplateManagerDal
    /// (cms_TemplateListView) and added, updated and deleted through 011's EkContent, which keeps a
    /// template's file name relative to the site path.
    /// </summary>
    public class TemplateManager : CmsBusinessObject, ITemplateManager
    {
        public TemplateManager() { }

        public TemplateManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        private TemplateManagerDal Dal { get { return new TemplateManagerDal(RequestInformation); } }

        /// <summary>Adds the template; the data gets the new id.</summary>
        public TemplateData Add(TemplateData templateData) { return Content.AddTemplatev2_0(templateData); }

        public TemplateData Update(TemplateData templateData)
        {
            Content.UpdateTemplatev2_0(templateData);
            return templateData;
        }

        public void Delete(long templateDataId) { Content.PurgeTemplate(templateDataId); }

        /// <summary>The template with the id, or null.</summary>
        public TemplateData GetItem(long templateDataId)
        {
            var criteria = new TemplateCriteria();
            criteria.AddFilter(TemplateDataProperty.Id, CriteriaFilterOperator.EqualTo, templateDataId);
            List<TemplateData> templates = Dal.GetList(criteria);
            return templates.Count > 0 ? templates[0] : null;
        }

        public List<TemplateData> GetList(TemplateCriteria templateCriteria) { return Dal.GetList(templateCriteria); }

        public List<TemplateData> GetListRef(ref TemplateCriteria criteria) { return Dal.GetList(criteria); }
    }
}

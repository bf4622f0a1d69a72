using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.Authoring;
using Jallavik.Cms.Settings.DataIO;

namespace Jallavik.Cms.BusinessObjects.Settings.Authoring
{
    /// <summary>
    /// The in-process style business object (IStyleManager) that ObjectFactory.GetStyleManager hands
    /// out: the styles authors apply in the editor, kept through StyleDal. A style is checked
    /// (StyleData.Validate) before an administrator's write reaches the store.
    /// </summary>
    public class StyleManager : CmsBusinessObject, IStyleManager
    {
        public StyleManager() { }

        public StyleManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        private StyleDal Dal { get { return new StyleDal(RequestInformation); } }

        public StyleData Add(StyleData ctaData)
        {
            ValidateDataObject(ctaData);
            ValidatePermissions();
            return Dal.Add(ctaData);
        }

        public StyleData Update(StyleData ctaData)
        {
            ValidateDataObject(ctaData);
            ValidatePermissions();
            return Dal.Update(ctaData);
        }

        public void Delete(long id)
        {
            ValidatePermissions();
            Dal.Delete(id);
        }

        /// <summary>The style with the id, or null.</summary>
        public StyleData GetItem(long id)
        {
            var criteria = new StyleCriteria();
            criteria.AddFilter(StyleProperty.Id, CriteriaFilterOperator.EqualTo, id);
            List<StyleData> styles = Dal.GetList(criteria);
            return styles.Count > 0 ? styles[0] : null;
        }

        public List<StyleData> GetList(StyleCriteria styleCriteria) { return Dal.GetList(styleCriteria); }
    }
}

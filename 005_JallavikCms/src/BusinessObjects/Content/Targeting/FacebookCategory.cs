/*
 * Wraps each FacebookCategoryDal call in start and end log entries. The end entry is written in a
 * finally block, so it follows the call even when the call throws. Add and Update run
 * ValidateDataObject before anything is stored, while Delete and GetList pass straight through.
 * GetItem is GetList with an id filter.
 */
using Jallavik.Cms.BusinessObjects.Content.Targeting.DataIO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content.Targeting;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Content.Targeting
{
    /// <summary>
    /// The Facebook categories that the likes targeting rule offers (ObjectFactory.GetFacebookCategory):
    /// a category is checked (a name and a code) before it is stored through FacebookCategoryDal.
    /// </summary>
    public class FacebookCategory : CmsBusinessObject, IFacebookCategory
    {
        private FacebookCategoryDal _dal;

        public FacebookCategory() { }

        public FacebookCategory(EkRequestInformation requestInformation) : base(requestInformation) { }

        private FacebookCategoryDal Dal
        {
            // Created on first use and then reused for the life of this object, so it keeps the
            // request information present at that time.
            get { return _dal ?? (_dal = new FacebookCategoryDal(RequestInformation)); }
        }

        public FacebookCategoryData Add(FacebookCategoryData facebookCategoryData)
        {
            Log.WriteStartMethod();
            // Runs before the try, so when validation throws no end entry is logged.
            ValidateDataObject(facebookCategoryData);
            try
            {
                return Dal.Add(facebookCategoryData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public FacebookCategoryData Update(FacebookCategoryData facebookCategoryData)
        {
            Log.WriteStartMethod();
            ValidateDataObject(facebookCategoryData);
            try
            {
                return Dal.Update(facebookCategoryData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                Dal.Delete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>The category with the id, or null.</summary>
        public FacebookCategoryData GetItem(long id)
        {
            var criteria = new Criteria<FacebookCategoryProperty>();
            criteria.AddFilter(FacebookCategoryProperty.Id, CriteriaFilterOperator.EqualTo, id);
            // FirstOrDefault gives null when no category has the id; the lookup is logged as a
            // GetList call.
            return GetList(criteria).FirstOrDefault();
        }

        public List<FacebookCategoryData> GetList(Criteria<FacebookCategoryProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return Dal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
    }
}

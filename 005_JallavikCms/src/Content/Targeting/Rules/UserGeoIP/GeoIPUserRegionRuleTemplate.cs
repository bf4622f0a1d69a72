/*
 * A targeting rule that compares the visitor's region, from the location lookup, with a region
 * chosen in the rule. The value field lists regions from the region store, loaded once per
 * instance and keyed by region code. Evaluate returns false when no location is known.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms;
using System.ComponentModel.Composition;


namespace Jallavik.Cms.Content.Targeting.Rules.UserGeoIP
{
    [ExportRuleTemplate(Order = 2210)]
    public class GeoIPUserRegionRuleTemplate : GeoIPUserRuleTemplate<StringOperatorField>
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        /// <summary>
        /// The default property type is the localized region label, which the base class also uses
        /// to build the rule's text and title.
        /// </summary>
        public GeoIPUserRegionRuleTemplate():base(ekmsg.GetMessage("lbl us regions")){}
        public GeoIPUserRegionRuleTemplate(string userPropertyType) : base (userPropertyType){}
        public override bool Evaluate(Rule rule)
        {
            string ruleValue = rule.Values["value"];
            string compare = rule.Values["operator"];

            UserLocationData userLocationData = null;
            
            userLocationData = UserContext.GetCurrentUserLocationInfo();

            // The rule value is the first operand and the visitor's Region the second, so for an
            // operator that is not symmetric the order matters. A match depends on Region using
            // the same codes as the option keys.
            return (userLocationData != null && this.FieldOperator.Evaluate(ruleValue, compare, userLocationData.Region));
        }



        Dictionary<string, Field> _fields;
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    this.AddField(this.FieldOperator);
                    // Unlike the country rule, no option is preselected as the default.
                    EnumField field2 = new EnumField(new LocalizableValue("Value", ekmsg.GetMessage("generic value")));
                
                    foreach (RegionData region in RegionData)
                    {
                        LocalizableValue value2 = new LocalizableValue(region.Code, region.Name);

                        field2.Options.Add(value2);
                    }
                  
                    this._fields.Add("value", field2);
                }
                return this._fields;
            }
        }



        private List<RegionData> _regionData = null;
        protected virtual List<RegionData> RegionData
        {
            get
            {
                // Cached per instance. A null from GetList is not cached.
                if (this._regionData != null) { return this._regionData; }

                {
                    Criteria<RegionProperty> rgnCriteria = new Criteria<RegionProperty>();
                    // Filters on Active equal to 0, orders by Name descending, and takes the first
                    // page of up to 500 rows, so any further regions are not offered.
                    rgnCriteria.AddFilter(RegionProperty.Active, CriteriaFilterOperator.EqualTo, 0);
                    rgnCriteria.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending;
                    rgnCriteria.OrderByField = RegionProperty.Name;
                    rgnCriteria.PagingInfo.CurrentPage = 1;
                    rgnCriteria.PagingInfo.RecordsPerPage = 500;


                    IRegion region = Jallavik.Cms.ObjectFactory.GetRegion();

                    this._regionData = region.GetList(rgnCriteria);
                    
                }


                return this._regionData;
            }
        }
      
    }
}

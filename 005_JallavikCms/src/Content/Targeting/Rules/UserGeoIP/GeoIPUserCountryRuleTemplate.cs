/*
 * A targeting rule that compares the visitor's country, from the location lookup, with a country
 * chosen in the rule. The value field is an enum of countries from the country store, cached per
 * instance. The visitor's own country is preselected when it appears in that list. Evaluate
 * returns false when no location is known.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms;
using System.ComponentModel.Composition;

namespace Jallavik.Cms.Content.Targeting.Rules.UserGeoIP
{
    [ExportRuleTemplate(Order = 2200)]
    public class GeoIPUserCountryRuleTemplate : GeoIPUserRuleTemplate<StringOperatorField>
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        public GeoIPUserCountryRuleTemplate()
            : base(ekmsg.GetMessage("lbl country"))
        {
        }
        public GeoIPUserCountryRuleTemplate(string userPropertyType) : base (userPropertyType){}
        public override bool Evaluate(Rule rule)
        {
            string ruleValue = rule.Values["value"];
            string compare = rule.Values["operator"];

            UserLocationData userLocationData = null;

            userLocationData = UserContext.GetCurrentUserLocationInfo();

            // The rule value is the first operand and the visitor's country code the second, which
            // is the reverse of the profile-based templates. For an operator that is not
            // symmetric, this order decides the result.
            return (userLocationData != null && this.FieldOperator.Evaluate(ruleValue, compare, userLocationData.CountryCode));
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
                    EnumField field2 = new EnumField(new LocalizableValue("Value", ekmsg.GetMessage("generic value")));


                    UserLocationData defaultValue = null;
                    
                    // The visitor's location is read when the fields are first built. The
                    // preselected default therefore reflects whichever request first triggers that
                    // build on this instance.
                    defaultValue = UserContext.GetCurrentUserLocationInfo();

                    foreach (CountryData Ctry in CountryData)
                    {
                        LocalizableValue value2 = new LocalizableValue(Ctry.ShortIsoCode, Ctry.Name);

                        field2.Options.Add(value2);
                        // Options are keyed by the short ISO code, the same form as CountryCode,
                        // which lets this comparison find the default.
                        if (defaultValue != null && Ctry.ShortIsoCode == defaultValue.CountryCode)
                        {
                            field2.DefaultValue = value2;
                        }
                    }
               
                    this._fields.Add("value", field2);
                }
                return this._fields;
            }
        }
        private List<CountryData> _countryData = null;
        protected virtual List<CountryData> CountryData
        {
            get
            {
                // Loaded once per instance. A null result from GetList is not cached and would be
                // requested again.
                if (this._countryData != null) { return this._countryData; }

                {
                    Criteria<CountryProperty> ctryCriteria = new Criteria<CountryProperty>();
                    // Filters on Active equal to 0, orders by Order descending, and takes the
                    // first page of up to 500 rows.
                    ctryCriteria.AddFilter(CountryProperty.Active, CriteriaFilterOperator.EqualTo, 0);
                    ctryCriteria.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending;
                    ctryCriteria.OrderByField = CountryProperty.Order;
                    ctryCriteria.PagingInfo.CurrentPage = 1;
                    ctryCriteria.PagingInfo.RecordsPerPage = 500;


                    ICountry iCtry = Jallavik.Cms.ObjectFactory.GetCountry();

                    this._countryData = iCtry.GetList(ctryCriteria);
                    
                }


                return this._countryData;
            }
        }
    }
}

/*
 * Shared base for location-based rules. Its constructor creates the operator field of type T under
 * the name operator and records the property type. It puts the rule in the user regional group and
 * builds the text and title from the escaped property type. Subclasses supply Evaluate and the
 * value field.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Content.Targeting.Rules.UserGeoIP
{
    public abstract class GeoIPUserRuleTemplate<T> : RuleTemplate where T : EnumField, new()
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        public GeoIPUserRuleTemplate(string geoIPPropertyType)
            :base(geoIPPropertyType)
        {
            T f = new T();
            f.Name = new LocalizableValue("operator", ekmsg.GetMessage("generic operator"));
            this.FieldOperator = f;
            this.GeoIPPropertyType = geoIPPropertyType;
            this._group = new LocalizableValue("usergeoipProperties", "User Regional Info", "tcrulegroup usergeoipproperties");
            // After string.Format, the doubled braces become literal {operator} and {value}
            // placeholders, preceded by the localized users prefix and the escaped property type.
            this._text = string.Format(ekmsg.GetMessage("lbl users") + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.GeoIPPropertyType));
            this._title = string.Format("{0}", this.EscapeRuleText(this.GeoIPPropertyType));
        }
        public string GeoIPPropertyType { get; set; }
        public T FieldOperator { get; set; }
        private LocalizableValue _group;
        private string _text;
        private string _title;
        /// <summary>
        /// The group can be replaced after construction, but the text and title cannot.
        /// </summary>
        public override LocalizableValue Group
        {
            get
            {
                return this._group;
            }
            set
            {
                this._group = value;
            }
        }
        public override string Text
        {
            get
            {
                return this._text;
            }
        }
        public override string Title
        {
            get
            {
                return this._title;
            }
        }
    }
}

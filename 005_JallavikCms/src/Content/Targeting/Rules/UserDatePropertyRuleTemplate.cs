/*
 * Compares a date held in one of the user's custom properties with a date set in the rule, using a
 * DateOperatorField with the user's value on the left. It overrides the inherited Text with an
 * {operator} {date} template followed by a date-format hint. Its Fields keys "operator" and "date"
 * match what Evaluate reads.
 */
namespace Jallavik.Cms.Content.Targeting.Rules
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public class UserDatePropertyRuleTemplate : UserPropertyRuleTemplate
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private DateOperatorField _fldOperator;
        private string _text;

        public UserDatePropertyRuleTemplate(UserCustomPropertyData customProperty)
            : base(customProperty)
        {
            this._fldOperator = new DateOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
            // {0} takes the escaped property name, and the doubled braces come out of
            // string.Format as the literal {operator} and {date} placeholders.
            this._text = string.Format(ekmsg.GetMessage("lbl users") + " {0} {{operator}} {{date}} " + ekmsg.GetMessage("generic yyyymmdd"), base.EscapeRuleText(_customProperty.Name));
        }

        #region RuleTemplate Override
        public override bool Evaluate(Rule rule)
        {
            string oper = rule.Values["operator"];
            // Null converts to DateTime.MinValue, and text that is not a date throws
            // FormatException.
            DateTime val = Convert.ToDateTime(rule.Values["date"]);
            User.EkUser userObj = new User.EkUser(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            // Properties are fetched anew for the current user on each evaluation, and a null
            // result means no match.
            CustomAttribute[] customProperties = userObj.GetUserCustomProperties(userObj.RequestInformation.UserId);
            if (customProperties == null)
            {
                return false;
            }
            foreach (CustomAttribute property in customProperties)
            {
                if (property.Id == this._customProperty.Id)
                {
                    // A null stored value yields no match, and text that is not a date
                    // throws FormatException.
                    if (property.Value == null)
                    {
                        return false;
                    }
                    // Parsing goes through the value's ToString and follows the current culture's
                    // date rules.
                    DateTime userPropValue = DateTime.Parse(property.Value.ToString());
                    return this._fldOperator.Evaluate(userPropValue, oper, val);
                }
            }
            // Reached when the user has no property with this template's Id.
            return false;
        }
        #endregion

        #region Fields
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (_fields == null)
                {
                    _fields = new Dictionary<string, Field>();
                    this.AddField(this._fldOperator);
                    this.AddDateField("date", ekmsg.GetMessage("lbl generic date"), "");
                }
                return _fields;
            }
        }
        private Dictionary<string, Field> _fields;
        #endregion

        #region Text
        public override string Text
        {
            get
            {
                return _text;
            }
        }
        #endregion

    }

}

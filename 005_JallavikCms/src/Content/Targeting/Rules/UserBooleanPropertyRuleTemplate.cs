/*
 * Matches a user's boolean custom property against the true or false chosen in the rule. Evaluate
 * loads the current user's custom properties on every call and finds the one whose Id equals the
 * template's property. It tests plain equality because there is no operator field. Text is
 * replaced here with a template that has only a {value} placeholder.
 */
namespace Jallavik.Cms.Content.Targeting.Rules
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public class UserBooleanPropertyRuleTemplate : UserPropertyRuleTemplate
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private string _text;

        public UserBooleanPropertyRuleTemplate(UserCustomPropertyData customProperty)
            : base(customProperty)
        {
            // {0} receives the escaped property name, and the doubled braces come out of
            // string.Format as a literal {value} placeholder.
            this._text = string.Format(ekmsg.GetMessage("lbl users") + " {0} " + ekmsg.GetMessage("generic is") + " {{value}}", base.EscapeRuleText(_customProperty.Name));
        }

        #region RuleTemplate Override
        public override bool Evaluate(Rule rule)
        {
            // Convert.ToBoolean accepts "True" or "False" in any case, turns null into false and
            // throws FormatException on other text.
            bool val = Convert.ToBoolean(rule.Values["value"]);
            User.EkUser userObj = new User.EkUser(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            CustomAttribute[] customProperties = userObj.GetUserCustomProperties(userObj.RequestInformation.UserId);
            if (customProperties == null)
            {
                return false;
            }
            foreach (CustomAttribute property in customProperties)
            {
                if (property.Id == this._customProperty.Id)
                {
                    // A null stored value converts to false, so it matches a rule whose value is
                    // false.
                    bool userPropValue = Convert.ToBoolean(property.Value);
                    return (userPropValue == val);
                }
            }
            // Reached when this user has no property with a matching Id, which means no match.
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
                    this.AddBoolField("value", ekmsg.GetMessage("generic value"), "");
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

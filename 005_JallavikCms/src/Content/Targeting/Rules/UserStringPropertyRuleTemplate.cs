/*
 * Compares a string custom property of the current user with text typed into the rule, using a
 * StringOperatorField with the user's value on the left. The inherited Text template applies.
 * Fields offers the "operator" and "value" keys that Evaluate reads.
 */
namespace Jallavik.Cms.Content.Targeting.Rules
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public class UserStringPropertyRuleTemplate : UserPropertyRuleTemplate
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private StringOperatorField _fldOperator;

        public UserStringPropertyRuleTemplate(UserCustomPropertyData customProperty)
            : base(customProperty)
        {
            this._fldOperator = new StringOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        #region RuleTemplate Override
        public override bool Evaluate(Rule rule)
        {
            string oper = rule.Values["operator"];
            // Used exactly as stored in the rule, with no conversion.
            string val = rule.Values["value"];
            User.EkUser userObj = new User.EkUser(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            // Re-read for the current user on each call, and a null array means no match.
            CustomAttribute[] customProperties = userObj.GetUserCustomProperties(userObj.RequestInformation.UserId);
            if (customProperties == null)
            {
                return false;
            }
            foreach (CustomAttribute property in customProperties)
            {
                if (property.Id == this._customProperty.Id)
                {
                    // A stored value that is not a string becomes null here. It is still handed to
                    // the operator field rather than rejected.
                    string userPropValue = property.Value as string;
                    return this._fldOperator.Evaluate(userPropValue, oper, val);
                }
            }
            // Users who lack this property never match.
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
                    this.AddStringField("value", ekmsg.GetMessage("generic value"), "");
                }
                return _fields;
            }
        }
        private Dictionary<string, Field> _fields;
        #endregion
    }
}

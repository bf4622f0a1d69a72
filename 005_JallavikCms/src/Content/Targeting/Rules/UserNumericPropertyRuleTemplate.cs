/*
 * Compares a numeric custom property of the current user with a number in the rule through a
 * NumericOperatorField, with the user's value on the left. It adds no Text of its own, so the
 * inherited "{operator} {value}" template applies. Its Fields keys match those placeholders and
 * the keys Evaluate reads.
 */
namespace Jallavik.Cms.Content.Targeting.Rules
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public class UserNumericPropertyRuleTemplate : UserPropertyRuleTemplate
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private NumericOperatorField _fldOperator;

        public UserNumericPropertyRuleTemplate(UserCustomPropertyData customProperty)
            : base(customProperty)
        {
            this._fldOperator = new NumericOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        #region RuleTemplate Override
        public override bool Evaluate(Rule rule)
        {
            string oper = rule.Values["operator"];
            // Parsed with the current culture. Null becomes 0 and non-numeric text throws
            // FormatException.
            double val = Convert.ToDouble(rule.Values["value"]);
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
                    double userPropValue = Convert.ToDouble(property.Value);
                    return this._fldOperator.Evaluate(userPropValue, oper, val);
                }
            }
            // If the user has no property with this Id, the result is false whatever the operator.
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
                    this.AddNumericField("value", ekmsg.GetMessage("generic value"), "");
                }
                return _fields;
            }
        }
        private Dictionary<string, Field> _fields;
        #endregion
    }

}

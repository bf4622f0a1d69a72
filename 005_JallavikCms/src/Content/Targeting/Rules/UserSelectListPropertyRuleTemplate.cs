/*
 * Matches a select-list custom property of the current user against one option chosen in the rule.
 * Options come from the property's semicolon-separated list. Each entry may carry a stored value
 * inside #[# and #]# markers, and GetCustomPropertyLocalizableValue splits it into value and
 * display text. Evaluate runs the user's stored string through the same split before the
 * EnumOperatorField compares it with the rule's value, so stored entries and options are compared
 * on the same part.
 */
namespace Jallavik.Cms.Content.Targeting.Rules
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text.RegularExpressions;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    public class UserSelectListPropertyRuleTemplate : UserPropertyRuleTemplate
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

        private EnumOperatorField _fldOperator;

        public UserSelectListPropertyRuleTemplate(UserCustomPropertyData customProperty)
            : base(customProperty)
        {
            this._fldOperator = new EnumOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
        }

        #region RuleTemplate Override
        public override bool Evaluate(Rule rule)
        {
            string oper = rule.Values["operator"];
            string val = rule.Values["value"];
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
                    string userPropValue = property.Value as string;
                    // A stored value that is missing or not a string gives no match before any
                    // parsing.
                    if (userPropValue == null)
                    {
                        return false;
                    }
                    // The stored string is replaced by the Value of its parsed form, so a stored
                    // "Red#[#r1#]#" is compared as "r1".
                    userPropValue = GetCustomPropertyLocalizableValue(userPropValue).Value;
                    return this._fldOperator.Evaluate(userPropValue, oper, val);
                }
            }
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
                    EnumField optionsField = new EnumField(new LocalizableValue("value", ekmsg.GetMessage("generic value"), "value"));
                    // Split keeps empty entries, so a trailing ';' yields an option whose value
                    // and display are both empty.
                    string[] options = this._customProperty.PropertyValidationSelectList.Split(';');
                    int startIndex = 0;
                    if (this._customProperty.PropertyValidationType > 0)
                    {
                        startIndex = 1; //ignore number of rows field
                    }
                    for (int i = startIndex; i < options.Length; i++)
                    {
                        optionsField.Options.Add(GetCustomPropertyLocalizableValue(options[i]));
                    }
                    _fields.Add("value", optionsField);
                }
                return _fields;
            }
        }
        private Dictionary<string, Field> _fields;
        #endregion

        private LocalizableValue GetCustomPropertyLocalizableValue(string propertyValue)
        {
            string sValue = propertyValue;
            string dValue = sValue;

            if (propertyValue.Contains("#[#"))
            {
                // Group 1 is the text before the first #[#, group 2 runs greedily to the last #]#,
                // and group 3 is whatever follows. For example, "Red#[#r1#]#" gives value "r1" and
                // display "Red".
                Regex r = new Regex(@"^(.*?)#\[#(.*)#\]#(.*?)$");
                Match m = r.Match(propertyValue);
                if (m.Groups != null && m.Groups.Count == 4)
                {
                    // The text after the markers is checked last, so when both sides are non-empty
                    // it wins as the display text: "A#[#k#]#B" shows "B".
                    if (m.Groups[1] != null && !string.IsNullOrEmpty(m.Groups[1].Value))
                    {
                        dValue = m.Groups[1].Value;
                    }
                    if (m.Groups[2] != null && !string.IsNullOrEmpty(m.Groups[2].Value))
                    {
                        sValue = m.Groups[2].Value;
                    }
                    if (m.Groups[3] != null && !string.IsNullOrEmpty(m.Groups[3].Value))
                    {
                        dValue = m.Groups[3].Value;
                    }
                }
            }

            // sValue is passed first. With no closing #]#, or with no markers at all, value and
            // display are both the whole input, as with "Blue".
            return new LocalizableValue(sValue, dValue);
        }
    }
}

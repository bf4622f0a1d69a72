using Jallavik.Cms.Common;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// StringOperatorField holds an OperatorField that allows the following operators:
    /// Equals, NE, LE, GE, LT, GT, Contains, StartsWith, EndsWith
    /// </summary>
    public class StringOperatorField : OperatorField<string>
    {
        /// <summary>
        /// The message helper is built from the request information of the request in progress, so
        /// these captions are in that request's language.
        /// </summary>
        static EkMessageHelper CreateMessageHelper() { return new EkMessageHelper(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
        /// <summary />
        public StringOperatorField() : this("operator", "operator", "")
        {
        }
        /// <summary />
        public StringOperatorField(string value, string caption, string localeRef) : base(new LocalizableValue(value, caption, localeRef))
        {
            EkMessageHelper ekmsg = CreateMessageHelper();
            // Only these five operators are offered in the UI, although Evaluate also accepts LE,
            // GE, LT and GT.
            AddOperator("Equals", ekmsg.GetMessage("generic is"), "is");
            AddOperator("NE", ekmsg.GetMessage("generic isnot"), "is not");
            AddOperator("Contains", ekmsg.GetMessage("generic contains"), "contains");
            AddOperator("StartsWith", ekmsg.GetMessage("generic starts with"), "starts with");
            AddOperator("EndsWith", ekmsg.GetMessage("generic ends with"), "ends with");
        }
        /// <summary />
        public override bool Evaluate(string value1, string op, string value2)
        {
            // Null is treated as the empty string, so null "is" "" evaluates true and anything
            // "starts with" null is true.
            if (value1 == null)
            {
                value1 = "";
            }
            if (value2 == null)
            {
                value2 = "";
            }
            switch (op)
            {
                case "Equals":
                    // Not case sensitive
                    return string.Equals(value1, value2, System.StringComparison.InvariantCultureIgnoreCase);
                case "NE":
                    // Not case sensitive
                    return !string.Equals(value1, value2, System.StringComparison.InvariantCultureIgnoreCase);
                case "LE":
                    // Not case sensitive
                    return string.Compare(value1, value2, System.StringComparison.InvariantCultureIgnoreCase) <= 0;
                case "GE":
                    // Not case sensitive
                    return string.Compare(value1, value2, System.StringComparison.InvariantCultureIgnoreCase) >= 0;
                case "LT":
                    // Not case sensitive
                    return string.Compare(value1, value2, System.StringComparison.InvariantCultureIgnoreCase) < 0;
                case "GT":
                    // Not case sensitive
                    return string.Compare(value1, value2, System.StringComparison.InvariantCultureIgnoreCase) > 0;
                // Contains lowercases both sides instead of using an ignore-case comparison, so it
                // can differ from the other operators for characters whose case mapping is not one
                // to one.
                case "Contains":
                    return value1.ToLowerInvariant().Contains(value2.ToLowerInvariant());
                case "StartsWith":
                    // Not case sensitive
                    return value1.StartsWith(value2, System.StringComparison.InvariantCultureIgnoreCase);
                case "EndsWith":
                    // Not case sensitive
                    return value1.EndsWith(value2, System.StringComparison.InvariantCultureIgnoreCase);
                // An unknown operator name makes the rule fail rather than throw.
                default:
                    return false;
            }
        }
    }
}

/*
 * Defines a numeric rule field whose default value is kept as text, and an operator field that
 * compares two doubles. DefaultValue converts between that text and a double using the current
 * culture. The operator field registers EQ and NE with captions from a message helper built for
 * the request in progress, and LT, GT, LE and GE with their symbols as captions. Evaluate switches
 * on the same codes.
 */
using Jallavik.Cms.Common;
using Newtonsoft.Json;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// Holds data about a numeric field type. Use with a <see cref="NumericOperatorField "/> 
    /// to provide comparing between two numeric values.
    /// </summary>
    [JsonObject]
    public class NumericField : Field
    {
        #region Constructor

        /// <summary />
        public NumericField(LocalizableValue name) : base(FieldType.Numeric, name)
        {
            
        }

        #endregion

        /// <summary />
        [JsonIgnore]
        public double DefaultValue
        {
            get
            {
                // A null or empty default reads as 0. Other text that is not a number in the
                // current culture throws FormatException.
                if (!string.IsNullOrEmpty(this.p_defaultValue))
                {
                    return System.Convert.ToDouble(this.p_defaultValue);
                }
                return 0;
            }
            // Written in the current culture, so under a comma-decimal culture 1.5 is stored as
            // "1,5".
            set { this.p_defaultValue = value.ToString(); }
        }

    }

    /// <summary>
    /// NumericOperatorField holds an OperatorField that allows the following operators:
    /// EQ, NE, LE, GE, LT, GT
    /// </summary>
    public class NumericOperatorField : OperatorField<double>
    {
        /// <summary>
        /// A new helper is built for each constructor call, so the EQ and NE captions depend on the
        /// request in progress when the field is created.
        /// </summary>
        static EkMessageHelper CreateMessageHelper() { return new EkMessageHelper(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
        /// <summary />
        public NumericOperatorField() : this("operator", "operator", "")
        {
        }
        /// <summary />
        public NumericOperatorField(string value, string caption, string localeRef = "") : base(new LocalizableValue(value, caption, localeRef))
        {
            EkMessageHelper ekmsg = CreateMessageHelper();
            AddOperator("EQ", ekmsg.GetMessage("generic is"), "is");
            AddOperator("NE", ekmsg.GetMessage("generic isnot"), "is not");
            // These four operators have no locale reference, and their captions are the symbols
            // themselves.
            AddOperator("LT", "<", "");
            AddOperator("GT", ">", "");
            AddOperator("LE", "<=", "");
            AddOperator("GE", ">=", "");
        }
        /// <summary />
        public override bool Evaluate(double value1, string op, double value2)
        {
            // Any code not listed returns false, including the "Equals" code that
            // StringOperatorField uses.
            switch (op)
            {
                case "EQ":
                    // This is an exact double comparison. If either side is NaN, NE is true and
                    // every other operator is false.
                    return value1 == value2;
                case "NE":
                    return value1 != value2;
                case "LE":
                    return value1 <= value2;
                case "GE":
                    return value1 >= value2;
                case "LT":
                    return value1 < value2;
                case "GT":
                    return value1 > value2;
                default:
                    return false;
            }
        }
    }
}

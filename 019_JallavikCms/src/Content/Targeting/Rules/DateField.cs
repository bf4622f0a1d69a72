using Jallavik.Cms.Common;
using Newtonsoft.Json; 

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// Holds data about a date field type. Use with a <see cref="DateOperatorField "/> 
    /// to provide comparing between two datetime values.
    /// </summary>
    [JsonObject]
    public class DateField : Field
    {
        #region Constructor

        /// <summary />
        public DateField(LocalizableValue name) : base(FieldType.Date, name)
        {
            
        }

        #endregion

        /// <summary />
        [JsonIgnore]
        public System.DateTime DefaultValue
        {
            // Parsed with the current culture; a null or empty default gives DateTime.MinValue, while
            // other unparsable text throws FormatException.
            get { return string.IsNullOrEmpty(this.p_defaultValue) ? System.DateTime.MinValue : System.Convert.ToDateTime(this.p_defaultValue); }
            // Only the date part is kept, so a time of day is lost on a round trip.
            set { this.p_defaultValue = value.ToString("yyyy-MM-dd"); }
        }

    }
    /// <summary>
    /// DateOperatorField holds an OperatorField that allows the following operators:
    /// EQ, NE, LE, GE, LT, GT
    /// </summary>
    public class DateOperatorField : OperatorField<System.DateTime>
    {
        /// <summary>
        /// Captions are read from the request information of the request in progress.
        /// </summary>
        static EkMessageHelper CreateMessageHelper() { return new EkMessageHelper(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
        /// <summary />
        public DateOperatorField() : this("operator", "operator", "")
        {
        }
        /// <summary />
        public DateOperatorField(string value, string caption, string localeRef) : base(new LocalizableValue(value, caption, localeRef))
        {
            EkMessageHelper ekmsg = CreateMessageHelper();
            AddOperator("EQ", ekmsg.GetMessage("generic is"), "is");
            AddOperator("NE", ekmsg.GetMessage("generic isnot"), "is not");
            AddOperator("LT", "<", "");
            AddOperator("GT", ">", "");
            AddOperator("LE", "<=", "");
            AddOperator("GE", ">=", "");
        }
        /// <summary />
        public override bool Evaluate(System.DateTime value1, string op, System.DateTime value2)
        {
            switch (op)
            {
                case "EQ":
                    // Only calendar dates are compared; 2020-01-01 09:00 equals 2020-01-01 23:00.
                    // Kind and time zone are not adjusted.
                    return value1.Date == value2.Date;
                case "NE":
                    return value1.Date != value2.Date;
                case "LE":
                    return value1.Date <= value2.Date;
                case "GE":
                    return value1.Date >= value2.Date;
                case "LT":
                    return value1.Date < value2.Date;
                case "GT":
                    return value1.Date > value2.Date;
                default:
                    return false;
            }
        }
    }
}

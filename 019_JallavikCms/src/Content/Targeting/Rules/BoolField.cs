using Jallavik.Cms.Common;
using Newtonsoft.Json;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// Holds data about a boolean field type. This field type has no operator fields.This field type allows for setting a default value
    /// for use in the UI.
    /// <seealso cref="BoolOperatorField"/>
    /// </summary>
    [JsonObject]
    public class BoolField : Field
    {

        #region Constructor

        /// <summary />
        public BoolField(LocalizableValue name) : base(FieldType.Bool, name)
        {
        }

        #endregion

        /// <summary />
        [JsonIgnore]
        public bool DefaultValue
        {
            // Convert.ToBoolean on a null string gives false, but any text other than "True" or
            // "False" (any case) throws FormatException.
            get { return System.Convert.ToBoolean(this.p_defaultValue); }
            // Stored as "True" or "False", which the getter reads back.
            set { this.p_defaultValue = value.ToString(); }
        }

    }

    /// <summary>
    /// BoolOperatorField holds an OperatorField that allows the following operators:
    /// EQ, NE
    /// </summary>
    public class BoolOperatorField : OperatorField<bool>
    {
        /// <summary>
        /// Captions are read from the request information of the request in progress.
        /// </summary>
        static EkMessageHelper CreateMessageHelper() { return new EkMessageHelper(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
        /// <summary />
        public BoolOperatorField() : this("operator", "operator", "")
        {
        }
        /// <summary />
        public BoolOperatorField(string value, string caption, string localeRef) : base(new LocalizableValue(value, caption, localeRef))
        {
            EkMessageHelper ekmsg = CreateMessageHelper();
            AddOperator("EQ", ekmsg.GetMessage("generic is"), "is");
            AddOperator("NE", ekmsg.GetMessage("generic isnot"), "is not");
        }
        /// <summary />
        public override bool Evaluate(bool value1, string op, bool value2)
        {
            // Operator names are case sensitive; anything other than "EQ" or "NE" returns false.
            switch (op)
            {
                case "EQ":
                    return value1 == value2;
                case "NE":
                    return value1 != value2;
                default:
                    return false;
            }
        }
    }
}

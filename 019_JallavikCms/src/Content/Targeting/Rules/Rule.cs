/*
 * Describes targeting-rule fields that Json.NET serializes, each with a type, a localizable name
 * and a default held as a plain string. EnumField keeps a list of options and maps that default
 * string to the matching option, while StringField exposes the string as is. OperatorField is an
 * EnumField whose options are operators, and its Evaluate applies one of them to two values.
 * EnumOperatorField supplies string equality and inequality.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    [JsonObject]
    public abstract class Field
    {
        /// <summary>
        /// Json.NET reads and writes the field type through this string. The getter gives the enum
        /// member name, and the setter parses it with Enum.Parse, which throws on a name FieldType
        /// does not define.
        /// </summary>
        [JsonProperty("type")]
        public String __type
        {
            get
            {
                return Type.ToString();
            }
            set
            {
                Type = (FieldType)Enum.Parse(typeof(FieldType), value);
            }
        }

        [JsonIgnore]
        protected FieldType Type;

        [JsonProperty("name")]
        public LocalizableValue Name = new LocalizableValue();

        /// <summary>
        /// Raw default stored under "defaultValue"; the DefaultValue properties of the subclasses
        /// are JsonIgnore views over this string.
        /// </summary>
        [JsonProperty("defaultValue")]
        public string p_defaultValue = "";

        public Field(FieldType type, LocalizableValue name)
        {
            Type = type;
            Name = name;
        }
    }

    public abstract class OperatorField<T> : EnumField
    {
        public OperatorField (LocalizableValue name)
            : base (name)
        {
        }
        public abstract bool Evaluate (T value1, string op, T value2);

        /// <summary>
        /// Appends an operator option, and the first one added also becomes the default.
        /// EnumOperatorField adds "Equals" and then "NE", so "Equals" ends up as its default.
        /// </summary>
        public virtual LocalizableValue AddOperator (string value, string caption, string localeRef)
        {
            LocalizableValue op = new LocalizableValue (value, caption, localeRef);
            Options.Add (op);
            if (1 == Options.Count) {
                DefaultValue = op;
            }
            return op;
        }
    }

    [JsonObject]
    public class EnumField : Field
    {
        public EnumField(LocalizableValue name)
            : base(FieldType.Enum, name)
        {
        }

        /// <summary>
        /// Keeps the caller's list instance as Options rather than a copy, so later changes to that
        /// list show here.
        /// </summary>
        public EnumField(LocalizableValue name, List<LocalizableValue> options)
            : this(name)
        {
            Options = options;
        }

        [JsonProperty ("options")]
        public List<LocalizableValue> Options = new List<LocalizableValue> ();

        [JsonIgnore]
        public LocalizableValue DefaultValue
        {
            get
            {
                // Returns the first option whose Value equals the stored default string, or the
                // default of LocalizableValue when none matches.
                return this.Options.Find (delegate (LocalizableValue value) {
                    return value.Value == p_defaultValue;
                });
            }
            set
            {
                this.p_defaultValue = value.Value;
            }
        }
    }

    public class EnumOperatorField : OperatorField<String> {
        public EnumOperatorField ()
            : this ("operator", "operator", "")
        {
        }

        public EnumOperatorField (string value, string caption, string localeRef)
            : base (new LocalizableValue (value, caption, localeRef))
        {
            Jallavik.Cms.Common.EkMessageHelper ekmsg = CreateMessageHelper ();
            AddOperator ("Equals", ekmsg.GetMessage ("generic is"), "is");
            AddOperator ("NE", ekmsg.GetMessage ("generic isnot"), "is not");
        }

        /// <summary>
        /// Captions are read from the request information of the request in progress.
        /// </summary>
        static Jallavik.Cms.Common.EkMessageHelper CreateMessageHelper () { return new Jallavik.Cms.Common.EkMessageHelper (Jallavik.Cms.ObjectFactory.GetRequestInfoProvider ().GetRequestInformation ()); }

        /// <summary>
        /// Only the two operator values added above are recognized, and any other op yields false.
        /// For example, ("a", "NE", "b") gives true and ("a", "Contains", "a") gives false. String
        /// == compares ordinally and is case-sensitive.
        /// </summary>
        public override bool Evaluate (String value1, string op, string value2)
        {
            switch (op) {
            case "Equals":
                return (value1 == value2);
            case "NE":
                return (value1 != value2);
            default:
                return false;
            }
        }
    }

    [JsonObject]
    public class StringField : Field
    {
        public StringField(LocalizableValue name)
            : base(FieldType.String, name)
        {
        }

        [JsonIgnore]
        public String DefaultValue
        {
            get
            {
                return this.p_defaultValue;
            }
            set
            {
                this.p_defaultValue = value;
            }
        }
    }
}

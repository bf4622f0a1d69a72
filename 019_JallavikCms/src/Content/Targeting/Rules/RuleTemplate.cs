using System.Collections.Generic;
using Newtonsoft.Json;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// An abstract implementation of IRuleTemplate. This abstract class implements a
    /// JSON serializable class that holds a RuleDataTemplate. This class also implements common
    /// methods for adding common field types, given some information about those fields.  
    /// It is up to the derived class to provide proper business logic to evaluate rules.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public abstract class RuleTemplate : IRuleTemplate
    {
        /// <summary>
        /// internal id of any given RuleDataTemplate implementation, "(none)" if not provided.
        /// </summary>
        private string _id;

        /// <summary>
        /// The English title of this rule template used for display. This should not contain any tokens.  If the tile
        /// needs display information such as display values of fields, the text should contain these tokens.  For example:
        /// Title: "Some Rule", Text "User {User's name} is in {Profile} group" 
        /// </summary>
        public abstract string Title { get; }

        /// <summary>
        /// The English description of this rule template used for display. 
        /// This should not contain any tokens.  Can be null.
        /// If the text needs display information such as display values of fields, the text should contain these tokens.
        /// For example:
        /// Title: "Some Rule", Text "User {User's name} is in {Profile} group" 
        /// </summary>
        public abstract string Text { get; }


        /// <summary>
        /// A collection of Fields that this RuleDataTemplate implementation holds.
        /// </summary>
        public abstract Dictionary<string, Field> Fields
        {
            get;
        }

        /// <summary>
        /// A method to evaluate the rule against this particular RuleDataTemplate implementation.   
        /// </summary>
        public abstract bool Evaluate(Rule rule);

        /// <summary />
        public RuleTemplate(string id)
        {
            // An empty or null id is stored as is but reported as "(none)" by the getter.
            this.ID = id;
        }

        /// <summary />
        [JsonProperty("id")]
        public string ID
        {
            get
            {
                // Both null and empty fall back to "(none)", so two templates without ids share
                // that id.
                if (!string.IsNullOrEmpty(_id))
                {
                    return _id;
                }
                return "(none)";
            }
            set { _id = value; }
        }

        /// <summary />
        [JsonProperty("group")]
        protected LocalizableValue jsonGroup
        {
            // Only members marked with JsonProperty are serialized; these protected wrappers
            // expose the virtual or abstract values under fixed JSON names.
            get { return this.Group; }
        }

        /// <summary />
        public virtual LocalizableValue Group
        {
            // The base template has no group and ignores assignments; a derived class must
            // override both accessors to keep one.
            get { return null; }
            set { }
        }

        /// <summary />
        [JsonProperty("enabled")]
        protected bool jsonEnabled
        {
            get { return this.Enabled; }
        }

        /// <summary />
        public virtual bool Enabled
        {
            get
            {
                // Templates are enabled unless a derived class overrides this.
                return true;
            }
        }

        /// <summary />
        [JsonProperty("title")]
        protected string jsonTitle
        {
            get { return this.Title; }
        }

        /// <summary />
        [JsonProperty("text")]
        protected string jsonText
        {
            get { return this.Text; }
        }

        /// <summary />
        [JsonProperty("fields")]
        protected Dictionary<string, Field> jsonFields
        {
            get { return this.Fields; }
        }

        /// <summary />
        public virtual Field AddField(EnumField field)
        {
            // Keyed by the field's Name.Value; Dictionary.Add throws ArgumentException if that key
            // already exists.
            this.Fields.Add(field.Name.Value, field);
            return field;
        }

        /// <summary />
        public virtual StringField AddStringField(string key, string name, string localeRef = "")
        {
            // The key is both the dictionary key and the field's Value, so it must be unique
            // within Fields or Add throws.
            var field = new StringField(new LocalizableValue(key, name, localeRef));
            this.Fields.Add(key, field);
            return field;
        }

        /// <summary />
        public virtual BoolField AddBoolField(string key, string name, string localeRef)
        {
            var field = new BoolField(new LocalizableValue(key, name, localeRef));
            this.Fields.Add(key, field);
            return field;
        }

        /// <summary />
        public virtual NumericField AddNumericField(string key, string name, string localeRef = "")
        {
            var field = new NumericField(new LocalizableValue(key, name, localeRef));
            this.Fields.Add(key, field);
            return field;
        }

        /// <summary />
        public virtual DateField AddDateField(string key, string name, string localeRef)
        {
            var field = new DateField(new LocalizableValue(key, name, localeRef));
            this.Fields.Add(key, field);
            return field;
        }

        /// <summary />
        protected string EscapeRuleText(string ruleText)
        {
            // Braces mark tokens in rule text, so literal braces are turned into square brackets:
            // "a{b}" becomes "a[b]".
            return ruleText.Replace('{','[').Replace('}',']');
        }

    }
}

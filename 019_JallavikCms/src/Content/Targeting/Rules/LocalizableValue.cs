using Newtonsoft.Json;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// A JSON serializable class containing a Value, a Caption Value and optionally a LocaleRef for json string localization. This
    /// is typically used for titles, captions, operator captions. Any given LocalizableValue will report information
    /// meant for the end user to see.  Value will be the english string meant for the end user to see unless LocaleRef is 
    /// provided which will then override the English string with a localized value.  
    /// </summary>
    /// <example>
    /// new LocalizableValue(ekmsg.GetMessage("lbl doc type"),ekmsg.GetMessage("lbl doc type"),"lbl doc type");
    /// new LocalizableValue(ekmsg.GetMessage("generic summary"));
    /// </example>
    [JsonObject]
    public class LocalizableValue
    {

        /// <summary />
        [JsonProperty("value")]
        public string Value = "";
        /// <summary />
        [JsonProperty("caption")]
        public string Caption = "";
        /// <summary />
        [JsonProperty("localeRef")]
        public string LocaleRef = "";

        #region Constructors

        /// <summary />
        public LocalizableValue() { }
        /// <summary />
        public LocalizableValue(string value) : this(value, value, "")
        {
        }
        /// <summary />
        public LocalizableValue(string value, string caption) : this(value, caption, "")
        {
        }
        /// <summary />
        public LocalizableValue(string value, string caption, string localeRef)
        {
            // Values are stored as given; passing null here replaces the empty-string defaults
            // with null in the JSON.
            this.Value = value;
            this.Caption = caption;
            this.LocaleRef = localeRef;
        }
        #endregion 
    }
}

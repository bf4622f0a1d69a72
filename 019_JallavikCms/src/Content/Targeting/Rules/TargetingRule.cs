using System.Collections.Generic;
using Newtonsoft.Json;

namespace Jallavik.Cms.Content.Targeting.Rules
{
    /// <summary>
    /// One rule of a segment: the id of the rule template that evaluates it and the values chosen
    /// for the template's fields, keyed by field name ("operator", "value", "date", ...). A
    /// segment stores its rules as JSON.
    /// </summary>
    [JsonObject]
    public class Rule
    {
        /// <summary>
        /// The ID of the rule template (IRuleTemplate.ID) that evaluates this rule.
        /// </summary>
        [JsonProperty("id")]
        public string ID { get; set; }

        /// <summary>
        /// The field values, keyed by the template's field names.
        /// </summary>
        [JsonProperty("values")]
        public Dictionary<string, string> Values { get; set; } = new Dictionary<string, string>();
    }
}

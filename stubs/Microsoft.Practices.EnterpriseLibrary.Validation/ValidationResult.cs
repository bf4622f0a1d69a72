// Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (Enterprise Library Validation
// Application Block): one failed rule, written from the parts' calls.
using System;

namespace Microsoft.Practices.EnterpriseLibrary.Validation
{
    /// <summary>Describes one validation failure.</summary>
    [Serializable]
    public class ValidationResult
    {
        public ValidationResult(string message, object target, string key, string tag, Validator validator)
        {
            Message = message;
            Target = target;
            Key = key;
            Tag = tag;
            Validator = validator;
        }

        /// <summary>The text that describes the failure.</summary>
        public string Message { get; private set; }

        /// <summary>The object that failed (for a property rule, the object holding the property).</summary>
        public object Target { get; private set; }

        /// <summary>Names what failed, such as the property name.</summary>
        public string Key { get; private set; }

        /// <summary>A caller-defined label of the rule.</summary>
        public string Tag { get; private set; }

        /// <summary>The validator that found the failure, if any.</summary>
        [field: NonSerialized]
        public Validator Validator { get; private set; }
    }
}

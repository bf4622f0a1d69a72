// Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (Enterprise Library Validation
// Application Block): one failed rule, written from the parts' calls.
using System;
using System.Collections.Generic;

namespace Microsoft.Practices.EnterpriseLibrary.Validation
{
    /// <summary>Describes one validation failure.</summary>
    [Serializable]
    public class ValidationResult
    {
        private readonly IEnumerable<ValidationResult> nestedValidationResults;

        public ValidationResult(string message, object target, string key, string tag, Validator validator)
            : this(message, target, key, tag, validator, new ValidationResult[0])
        {
        }

        public ValidationResult(string message, object target, string key, string tag, Validator validator,
            IEnumerable<ValidationResult> nestedValidationResults)
        {
            Message = message;
            Target = target;
            Key = key;
            Tag = tag;
            Validator = validator;
            this.nestedValidationResults = nestedValidationResults ?? new ValidationResult[0];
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

        /// <summary>Failures found beneath this one.</summary>
        public IEnumerable<ValidationResult> NestedValidationResults
        {
            get { return nestedValidationResults; }
        }
    }
}

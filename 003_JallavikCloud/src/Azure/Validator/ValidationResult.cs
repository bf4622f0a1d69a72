/*
 * Outcome of a validation: a pass or fail flag and an explanatory message.
 */
using System;

namespace Jallavik.Cloud.Azure.Validator
{
    public class ValidationResult
    {
        public bool IsValid { get; set; }
        public String Message { get; set; }        
    }
}

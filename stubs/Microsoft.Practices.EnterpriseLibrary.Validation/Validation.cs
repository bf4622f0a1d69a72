// Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (Enterprise Library Validation
// Application Block): validates an object by the rule attributes on its properties.
using System;
using System.Reflection;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Microsoft.Practices.EnterpriseLibrary.Validation
{
    /// <summary>Validates objects by their rule attributes.</summary>
    public static class Validation
    {
        /// <summary>Checks every rule on the public properties of the target's own type.</summary>
        public static ValidationResults Validate<T>(T target)
        {
            ValidationResults results = new ValidationResults();
            foreach (PropertyInfo property in target.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public))
            {
                foreach (ValidatorAttribute attribute in Attribute.GetCustomAttributes(property, typeof(ValidatorAttribute), true))
                {
                    attribute.CreateValidator().DoValidate(property.GetValue(target, null), target, property.Name, results);
                }
            }
            return results;
        }
    }
}

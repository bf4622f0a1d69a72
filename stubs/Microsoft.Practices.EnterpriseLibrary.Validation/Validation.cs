// Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (Enterprise Library Validation
// Application Block): validates an object by the rule attributes on its properties and fields.
using System;
using System.Linq;
using System.Reflection;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Microsoft.Practices.EnterpriseLibrary.Validation
{
    /// <summary>Validates objects by their rule attributes.</summary>
    public static class Validation
    {
        /// <summary>Checks every rule of the default rule set on the target's public properties and fields.</summary>
        public static ValidationResults Validate<T>(T target)
        {
            return Validate(target, new string[0]);
        }

        /// <summary>
        /// Checks the rules of the given rule sets (the default set when none is given) on the public
        /// properties and fields of the target's own type.
        /// </summary>
        public static ValidationResults Validate<T>(T target, params string[] rulesets)
        {
            ValidationResults results = new ValidationResults();
            if (target == null) return results;
            string[] sets = rulesets == null || rulesets.Length == 0 ? new[] { string.Empty } : rulesets;
            Type type = target.GetType();
            const BindingFlags flags = BindingFlags.Instance | BindingFlags.Public;
            foreach (MemberInfo member in type.GetProperties(flags).Cast<MemberInfo>().Concat(type.GetFields(flags)))
            {
                PropertyInfo property = member as PropertyInfo;
                if (property != null && (property.GetIndexParameters().Length > 0 || !property.CanRead)) continue;
                foreach (ValidatorAttribute attribute in Attribute.GetCustomAttributes(member, typeof(ValidatorAttribute), true))
                {
                    if (!sets.Contains(attribute.Ruleset ?? string.Empty)) continue;
                    object value = property != null ? property.GetValue(target, null) : ((FieldInfo)member).GetValue(target);
                    attribute.CreateValidator().DoValidate(value, target, member.Name, results);
                }
            }
            return results;
        }
    }
}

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
        /// <summary>Checks every rule on the public properties and fields of the target's own type.</summary>
        public static ValidationResults Validate<T>(T target)
        {
            ValidationResults results = new ValidationResults();
            if (target == null) return results;
            Type type = target.GetType();
            const BindingFlags flags = BindingFlags.Instance | BindingFlags.Public;
            foreach (MemberInfo member in type.GetProperties(flags).Cast<MemberInfo>().Concat(type.GetFields(flags)))
            {
                PropertyInfo property = member as PropertyInfo;
                if (property != null && (property.GetIndexParameters().Length > 0 || !property.CanRead)) continue;
                foreach (ValidatorAttribute attribute in Attribute.GetCustomAttributes(member, typeof(ValidatorAttribute), true))
                {
                    object value = property != null ? property.GetValue(target, null) : ((FieldInfo)member).GetValue(target);
                    attribute.CreateValidator().DoValidate(value, target, member.Name, results);
                }
            }
            return results;
        }
    }
}

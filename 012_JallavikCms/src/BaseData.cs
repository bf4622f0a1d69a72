namespace Jallavik.Cms
{
    using System;
    using System.Runtime.Serialization;
    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// The base of the data classes: validation by the rule attributes on their properties.
    /// </summary>
    [Serializable]
    [DataContract]
    public abstract class BaseData<T> : ICmsBaseData<T>
        where T : class
    {
        /// <summary>
        /// Checks the rule attributes of the object's properties. A class with further rules
        /// overrides this and adds its failures to the base's results.
        /// </summary>
        public virtual ValidationResults Validate()
        {
            return Validation.Validate(this);
        }

        /// <summary>Validates, adds the failures to <paramref name="results"/>, and tells whether there were none.</summary>
        public virtual bool IsValid(ValidationResults results)
        {
            ValidationResults own = this.Validate();
            if (results != null)
            {
                results.AddAllResults(own);
            }
            return own.IsValid;
        }
    }
}

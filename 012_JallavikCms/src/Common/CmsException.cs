namespace Jallavik.Cms.Common
{
    using System;
    using System.Runtime.Serialization;
    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// The base of the CMS's own errors. It may carry the validation results that caused it, and a
    /// key that names the failed rule.
    /// </summary>
    [Serializable]
    public class CmsException : Exception
    {
        public CmsException() : this(string.Empty, new ValidationResults(), null) { }

        public CmsException(string message) : this(message, new ValidationResults(), null) { }

        public CmsException(string message, Exception innerException) : this(message, new ValidationResults(), innerException) { }

        public CmsException(string message, ValidationResults result) : this(message, result, null) { }

        public CmsException(string message, ValidationResults result, Exception innerException)
            : base(message, innerException)
        {
            this.ValidationResults = result ?? new ValidationResults();
        }

        /// <summary>A failure whose rule is named by <paramref name="key"/>.</summary>
        public CmsException(Guid key, string message) : this(key, message, new ValidationResults(), null) { }

        /// <summary>A failure whose rule is named by <paramref name="key"/>.</summary>
        public CmsException(Guid key, string message, ValidationResults result) : this(key, message, result, null) { }

        /// <summary>A failure whose rule is named by <paramref name="key"/>.</summary>
        public CmsException(Guid key, string message, ValidationResults result, Exception innerException)
            : this(message, result, innerException)
        {
            this.Key = key;
        }

        public CmsException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            this.ValidationResults = (ValidationResults)info.GetValue("ValidationResults", typeof(ValidationResults)) ?? new ValidationResults();
            this.Key = (Guid)info.GetValue("Key", typeof(Guid));
        }

        /// <summary>The validation failures behind the error; empty when there are none.</summary>
        public ValidationResults ValidationResults { get; private set; }

        /// <summary>Names the failed rule; empty when none was given.</summary>
        public Guid Key { get; private set; }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("ValidationResults", this.ValidationResults);
            info.AddValue("Key", this.Key);
        }
    }
}

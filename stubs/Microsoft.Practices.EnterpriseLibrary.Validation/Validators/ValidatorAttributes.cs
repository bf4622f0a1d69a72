// Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (Enterprise Library Validation
// Application Block): the attributes that put rules on properties, written from the parts' uses.
using System;
using System.Text.RegularExpressions;
using Microsoft.Practices.EnterpriseLibrary.Common;

namespace Microsoft.Practices.EnterpriseLibrary.Validation.Validators
{
    /// <summary>Puts a validation rule on a property, field or class.</summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Class, AllowMultiple = true, Inherited = true)]
    public abstract class ValidatorAttribute : Attribute
    {
        /// <summary>The failure text; it wins over a resource template.</summary>
        public string MessageTemplate { get; set; }

        /// <summary>Names the failure text in <see cref="MessageTemplateResourceType"/>.</summary>
        public string MessageTemplateResourceName { get; set; }

        /// <summary>The resource class that holds the failure text.</summary>
        public Type MessageTemplateResourceType { get; set; }

        /// <summary>Makes the validator of the rule, with its message template.</summary>
        public Validator CreateValidator()
        {
            Validator validator = DoCreateValidator();
            string template = MessageTemplate;
            if (template == null && MessageTemplateResourceType != null)
            {
                template = ResourceStringLoader.LoadString(MessageTemplateResourceType, MessageTemplateResourceName);
            }
            if (template != null) validator.MessageTemplate = template;
            return validator;
        }

        /// <summary>
        /// The factory method takes no argument here, whereas Enterprise Library's
        /// DoCreateValidator receives the target type of the member that carries the attribute.
        /// </summary>
        protected abstract Validator DoCreateValidator();
    }

    /// <summary>A rule on one value, which may be negated.</summary>
    public abstract class ValueValidatorAttribute : ValidatorAttribute
    {
        public bool Negated { get; set; }
    }

    public sealed class NotNullValidatorAttribute : ValueValidatorAttribute
    {
        protected override Validator DoCreateValidator()
        {
            return new NotNullValidator(Negated);
        }
    }

    public sealed class StringLengthValidatorAttribute : ValueValidatorAttribute
    {
        private readonly int lowerBound;
        private readonly RangeBoundaryType lowerBoundType;
        private readonly int upperBound;
        private readonly RangeBoundaryType upperBoundType;

        public StringLengthValidatorAttribute(int upperBound)
            : this(0, RangeBoundaryType.Ignore, upperBound, RangeBoundaryType.Inclusive)
        {
        }

        public StringLengthValidatorAttribute(int lowerBound, int upperBound)
            : this(lowerBound, RangeBoundaryType.Inclusive, upperBound, RangeBoundaryType.Inclusive)
        {
        }

        public StringLengthValidatorAttribute(int lowerBound, RangeBoundaryType lowerBoundType, int upperBound, RangeBoundaryType upperBoundType)
        {
            this.lowerBound = lowerBound;
            this.lowerBoundType = lowerBoundType;
            this.upperBound = upperBound;
            this.upperBoundType = upperBoundType;
        }

        protected override Validator DoCreateValidator()
        {
            return new StringLengthValidator(lowerBound, lowerBoundType, upperBound, upperBoundType, Negated);
        }
    }

    public sealed class RegexValidatorAttribute : ValueValidatorAttribute
    {
        private readonly string pattern;
        private readonly RegexOptions options;

        public RegexValidatorAttribute(string pattern) : this(pattern, RegexOptions.None) { }

        public RegexValidatorAttribute(string pattern, RegexOptions options)
        {
            this.pattern = pattern;
            this.options = options;
        }

        protected override Validator DoCreateValidator()
        {
            return new RegexValidator(pattern, options, Negated);
        }
    }

    public sealed class RangeValidatorAttribute : ValueValidatorAttribute
    {
        private readonly IComparable lowerBound;
        private readonly RangeBoundaryType lowerBoundType;
        private readonly IComparable upperBound;
        private readonly RangeBoundaryType upperBoundType;

        /// <summary>
        /// Only int and long bounds can be given here, whereas Enterprise Library's
        /// RangeValidatorAttribute also has overloads for other bound types, such as double.
        /// </summary>
        public RangeValidatorAttribute(int lowerBound, RangeBoundaryType lowerBoundType, int upperBound, RangeBoundaryType upperBoundType)
            : this((IComparable)lowerBound, lowerBoundType, upperBound, upperBoundType)
        {
        }

        public RangeValidatorAttribute(long lowerBound, RangeBoundaryType lowerBoundType, long upperBound, RangeBoundaryType upperBoundType)
            : this((IComparable)lowerBound, lowerBoundType, upperBound, upperBoundType)
        {
        }

        private RangeValidatorAttribute(IComparable lowerBound, RangeBoundaryType lowerBoundType, IComparable upperBound, RangeBoundaryType upperBoundType)
        {
            this.lowerBound = lowerBound;
            this.lowerBoundType = lowerBoundType;
            this.upperBound = upperBound;
            this.upperBoundType = upperBoundType;
        }

        protected override Validator DoCreateValidator()
        {
            return new RangeValidator(lowerBound, lowerBoundType, upperBound, upperBoundType, Negated);
        }
    }
}

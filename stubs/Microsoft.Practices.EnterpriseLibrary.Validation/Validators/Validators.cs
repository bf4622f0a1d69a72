// Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (Enterprise Library Validation
// Application Block): the value validators that the parts' attributes name, written from their calls.
using System;
using System.Text.RegularExpressions;

namespace Microsoft.Practices.EnterpriseLibrary.Validation.Validators
{
    /// <summary>How a bound of a range takes part in the check.</summary>
    public enum RangeBoundaryType
    {
        /// <summary>The bound is not checked.</summary>
        Ignore,
        /// <summary>A value equal to the bound passes.</summary>
        Inclusive,
        /// <summary>A value equal to the bound fails.</summary>
        Exclusive
    }

    /// <summary>A validator of one value whose outcome can be negated.</summary>
    public abstract class ValueValidator : Validator
    {
        protected ValueValidator(bool negated)
        {
            Negated = negated;
        }

        /// <summary>When true, the value fails where it would pass, and passes where it would fail.</summary>
        public bool Negated { get; private set; }

        public override void DoValidate(object objectToValidate, object currentTarget, string key, ValidationResults validationResults)
        {
            if (IsValid(objectToValidate) == Negated)
            {
                LogValidationResult(validationResults, GetMessage(objectToValidate, key), currentTarget, key);
            }
        }

        /// <summary>Whether the value passes the rule (before negation).</summary>
        protected abstract bool IsValid(object objectToValidate);
    }

    /// <summary>Checks that a value lies within bounds.</summary>
    internal static class RangeChecker
    {
        public static bool IsInRange(IComparable value, object lowerBound, RangeBoundaryType lowerBoundType,
            object upperBound, RangeBoundaryType upperBoundType)
        {
            if (lowerBoundType != RangeBoundaryType.Ignore)
            {
                int compared = value.CompareTo(Convert.ChangeType(lowerBound, value.GetType()));
                if (compared < 0 || (compared == 0 && lowerBoundType == RangeBoundaryType.Exclusive)) return false;
            }
            if (upperBoundType != RangeBoundaryType.Ignore)
            {
                int compared = value.CompareTo(Convert.ChangeType(upperBound, value.GetType()));
                if (compared > 0 || (compared == 0 && upperBoundType == RangeBoundaryType.Exclusive)) return false;
            }
            return true;
        }
    }

    /// <summary>Fails a null value.</summary>
    public class NotNullValidator : ValueValidator
    {
        public NotNullValidator(bool negated) : base(negated) { }

        protected override string DefaultMessageTemplate
        {
            get { return Negated ? "The value must be null." : "The value cannot be null."; }
        }

        protected override bool IsValid(object objectToValidate)
        {
            return objectToValidate != null;
        }
    }

    /// <summary>Checks the length of a string; a null string fails.</summary>
    public class StringLengthValidator : RangeValidator
    {
        public StringLengthValidator(int lowerBound, RangeBoundaryType lowerBoundType, int upperBound,
            RangeBoundaryType upperBoundType, bool negated)
            : base(lowerBound, lowerBoundType, upperBound, upperBoundType, negated)
        {
        }

        protected override string DefaultMessageTemplate
        {
            get { return "The length of the value must fall within the range \"" + LowerBound + "\" - \"" + UpperBound + "\"."; }
        }

        protected override bool IsValid(object objectToValidate)
        {
            string text = objectToValidate as string;
            return text != null && base.IsValid(text.Length);
        }
    }

    /// <summary>Checks a string against a regular expression; a null string fails.</summary>
    public class RegexValidator : ValueValidator
    {
        public RegexValidator(string pattern, RegexOptions options, bool negated)
            : base(negated)
        {
            Pattern = pattern;
            Options = options;
        }

        public string Pattern { get; private set; }
        public RegexOptions Options { get; private set; }

        protected override string DefaultMessageTemplate
        {
            get { return "The value does not match the regular expression \"" + Pattern + "\"."; }
        }

        protected override bool IsValid(object objectToValidate)
        {
            string text = objectToValidate as string;
            return text != null && Regex.IsMatch(text, Pattern, Options);
        }
    }

    /// <summary>Checks that a comparable value lies within bounds; a null value fails.</summary>
    public class RangeValidator : ValueValidator
    {
        public RangeValidator(IComparable lowerBound, RangeBoundaryType lowerBoundType, IComparable upperBound,
            RangeBoundaryType upperBoundType, bool negated)
            : base(negated)
        {
            LowerBound = lowerBound;
            LowerBoundType = lowerBoundType;
            UpperBound = upperBound;
            UpperBoundType = upperBoundType;
        }

        public IComparable LowerBound { get; private set; }
        public RangeBoundaryType LowerBoundType { get; private set; }
        public IComparable UpperBound { get; private set; }
        public RangeBoundaryType UpperBoundType { get; private set; }

        protected override string DefaultMessageTemplate
        {
            get { return "The value must fall within the range \"" + LowerBound + "\" - \"" + UpperBound + "\"."; }
        }

        protected override bool IsValid(object objectToValidate)
        {
            IComparable value = objectToValidate as IComparable;
            return value != null && RangeChecker.IsInRange(value, LowerBound, LowerBoundType, UpperBound, UpperBoundType);
        }
    }
}

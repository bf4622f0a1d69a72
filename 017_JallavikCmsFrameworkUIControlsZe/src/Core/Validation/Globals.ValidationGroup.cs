/*
 * Holds server-side validators for file extensions and letters-only input, plus helper classes
 * that compare two string values as text, integers, decimals or dates. Each validator's Validate
 * returns at once when disabled, reads the control's text through GetControlValue and records the
 * outcome in IsValid. The compare helpers share five virtual operations. CompareString compares
 * text, and each subclass overrides all five to parse both strings first, using a fallback value
 * when parsing fails.
 */
using System;
using System.Linq;
using System.Threading;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;
using Jallavik.Cms.Content;
using System.Text.RegularExpressions;
using System.Globalization;
using System.Resources;
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    public class FileNameExtensionValidator : InputValidator
    {
		/// <summary>
		/// Without a message argument, the fixed default text is used as the error message.
		/// </summary>
		public FileNameExtensionValidator(Control controlToValidate, string[] allowedExtensionList)
			: base(controlToValidate, "Please enter a file with the correct accepted extension.")
		{
			this.AllowedExtensionList = allowedExtensionList;
		}
		public FileNameExtensionValidator(Control controlToValidate, string[] allowedExtensionList, string errorMessage)
			: base(controlToValidate, errorMessage)
		{
			this.AllowedExtensionList = allowedExtensionList;
		}


        private string[]  AllowedExtensionList { get; set; }
        public override void Validate()
        {
			if (!this.Enabled)
			{
				return;
			}
            string valueToCheck = GetControlValue(null);
            // An empty or missing value is not checked at all, so IsValid stays as it was.
            if (!String.IsNullOrEmpty(valueToCheck))
            {
                // The extension is taken after the last dot and lowercased, and each allowed entry
                // is trimmed and lowercased, so "Report.PDF" matches the entry " pdf". An entry
                // with a leading dot, such as ".pdf", never matches, because the extracted text
                // has no dot.
                string fileExtension = this.GetFileExtension(valueToCheck).ToLower();
                foreach(string ext in AllowedExtensionList)
                {
                    if (ext.ToLower().Trim() == fileExtension)
                    {
                        return;
                    }
                }
                // Only a failed match sets IsValid. A match returns without touching it.
                this.IsValid = false;
            }
        }
        /// <summary>
        /// Returns "" for a name with no dot or with a trailing dot, and "archive.tar.gz" gives
        /// "gz". An empty allowed entry therefore matches such names.
        /// </summary>
        private string GetFileExtension(string fileName)
        {
            string val = String.Empty;
            if (!string.IsNullOrEmpty(fileName) && fileName.Contains('.'))
            {
                if (!fileName.EndsWith("."))
                {
                    val = fileName.Substring(fileName.LastIndexOf('.') + 1);
                }
            }
            return val;
        }

    }

    public class AlphaOnlyValidator : InputValidator
    {
		public AlphaOnlyValidator(Control controlToValidate)
			: base(controlToValidate, "Please enter all alphabetical characters.")
		{
		}
		public AlphaOnlyValidator(Control controlToValidate, string errorMessage)
			: base(controlToValidate, errorMessage)
		{
		}

        public override void Validate()
        {
			if (!this.Enabled)
			{
				return;
			}
            string valueToCheck = GetControlValue(null);
			// [a-z] with IgnoreCase accepts only ASCII letters in either case. "abc" and "ABC"
			// pass, while "ab c", "ab1" and accented letters fail. Unlike the extension check, the
			// next line always overwrites IsValid, and an empty value counts as valid.
			Regex regex = new Regex(@"^[a-z]+$", RegexOptions.IgnoreCase);
            this.IsValid = (String.IsNullOrEmpty(valueToCheck) || regex.IsMatch(valueToCheck) == true);
        }

    }

    internal class CompareDate : CompareString
    {
        public override bool CompareIsLessThan(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) < this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsLessThanOrEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) <= this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) == this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsGreaterThanOrEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) >= this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsGreaterThan(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) > this.GetValueFromString(valueToCompare));
        }

        /// <summary>
        /// Parses with the current thread's culture. Text that does not parse becomes
        /// DateTime.MinValue, so it is never later than any parsed date.
        /// </summary>
        protected DateTime GetValueFromString(string stringValue)
        {
            DateTimeFormatInfo formatInfo = Thread.CurrentThread.CurrentCulture.DateTimeFormat;
            DateTime date;
			if (DateTime.TryParse(stringValue, formatInfo, DateTimeStyles.None, out date))
                return date;
            else
                return DateTime.MinValue;
        }
    }

    internal class CompareDecimal : CompareString
    {
        public override bool CompareIsLessThan(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) < this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsLessThanOrEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) <= this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) == this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsGreaterThanOrEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) >= this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsGreaterThan(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) > this.GetValueFromString(valueToCompare));
        }

        /// <summary>
        /// Unparsable text, including null, becomes 0, so "abc" is treated as equal to "0".
        /// </summary>
        protected decimal GetValueFromString(string stringValue)
        {
            decimal val;
            if (Decimal.TryParse(stringValue, out val))
                return val;
            else
                return 0.0m;
        }
    }

    internal class CompareInteger : CompareString
    {
        public override bool CompareIsLessThan(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) < this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsLessThanOrEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) <= this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) == this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsGreaterThanOrEqual(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) >= this.GetValueFromString(valueToCompare));
        }

        public override bool CompareIsGreaterThan(string value, string valueToCompare)
        {
            return (this.GetValueFromString(value) > this.GetValueFromString(valueToCompare));
        }

        /// <summary>
        /// Unparsable or out-of-range text becomes 0, so "12.5" and "3000000000" both compare as 0.
        /// </summary>
        protected int GetValueFromString(string stringValue)
        {
            int val;
            if (int.TryParse(stringValue, out val))
                return val;
            else
                return 0;
        }
    }

    internal class CompareString
    {
        //  This is a generic string compare: compares length
        public virtual bool CompareIsLessThan(string value, string valueToCompare)
        {
            // A null argument throws here when Length is read.
            return value.Length < valueToCompare.Length;
        }

        public virtual bool CompareIsLessThanOrEqual(string value, string valueToCompare)
        {
            return value.Length <= valueToCompare.Length;
        }

        /// <summary>
        /// Equality is an exact, case-sensitive string match, while the four orderings compare
        /// lengths only. So "b" and "a" are neither less than, greater than nor equal to each
        /// other.
        /// </summary>
        public virtual bool CompareIsEqual(string value, string valueToCompare)
        {
            return value == valueToCompare;
        }

        public virtual bool CompareIsGreaterThanOrEqual(string value, string valueToCompare)
        {
            return value.Length >= valueToCompare.Length;
        }

        public virtual bool CompareIsGreaterThan(string value, string valueToCompare)
        {
            return value.Length > valueToCompare.Length;
        }

    }
}

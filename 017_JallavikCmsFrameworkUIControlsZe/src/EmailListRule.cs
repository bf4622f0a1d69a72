/*
 * Wraps a core EmailListRule as a CoreValidationRules entry, storing it in the base ValidationRule
 * and exposing its list delimiter.
 */
using System.Web;
using Core = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public class EmailListRule : CoreValidationRules
	{
		protected Core.Validation.EmailListRule EmailLisValidationtRule
		{
			get { return ValidationRule as Core.Validation.EmailListRule; }
			set { ValidationRule = value; }
		}

		/// <summary>
		/// Uses ";" and an empty error message; new EmailListRule() resolves to this constructor
		/// rather than to the one whose parameters are all optional.
		/// </summary>
		public EmailListRule()
		{
			EmailLisValidationtRule = new Core.Validation.EmailListRule(";","");
		}

		public EmailListRule(string listDelimitor = ";", string errorMessage = "")
		{
			EmailLisValidationtRule = new Core.Validation.EmailListRule(listDelimitor, errorMessage);
		}

		public string ListDelimitor
		{
			get { return this.EmailLisValidationtRule.ListDelimitor; }
			set { this.EmailLisValidationtRule.ListDelimitor = value; }
		}

	}
}

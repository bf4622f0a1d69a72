/*
 * Wraps a core UrlSchemaRule as a CoreValidationRules entry, keeping it in the base ValidationRule
 * and exposing its allowed schemas.
 */
using System.Web;
using Core = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public class UrlSchemaRule : CoreValidationRules
	{
		/// <summary>
		/// Reads back through an as-cast, so it returns null if ValidationRule was replaced with
		/// another rule type.
		/// </summary>
		protected Core.Validation.UrlSchemaRule UrlSchRule
		{
			get { return ValidationRule as Core.Validation.UrlSchemaRule; }
			set { ValidationRule = value; }
		}

		public UrlSchemaRule(string allowedSchemas="", string errorMessage="")
		{
			UrlSchRule = new Core.Validation.UrlSchemaRule(allowedSchemas,errorMessage);
		}

		public string AllowedSchemas
		{
			get { return this.UrlSchRule.AllowedSchemas; }
			set { this.UrlSchRule.AllowedSchemas = value; }
		}

	}
}

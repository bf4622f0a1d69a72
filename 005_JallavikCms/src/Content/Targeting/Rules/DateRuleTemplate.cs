/*
 * Matches a rule against the web server's current UTC date and time. The rule stores an operator
 * and a date, and Evaluate hands both to a DateOperatorField along with DateTime.UtcNow, which
 * does the comparison. Fields builds the "operator" and "date" fields once. These are the keys
 * Evaluate reads and the placeholders Text names.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using System;
	using System.Collections.Generic;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;

	[ExportRuleTemplate(Order = 2100)]
	public class DateRuleTemplate: RuleTemplate {
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		private DateOperatorField _fldOperator;
		/// <summary>
		/// Uses the same group values as the day-of-week and day-of-month templates.
		/// </summary>
		private LocalizableValue _group = new LocalizableValue("date", "Date and Time", "tcrulegroup date");

		public DateRuleTemplate()
			: base("date") {
			this._fldOperator = new DateOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
		}

		#region Group
		public override LocalizableValue Group {
			get { return this._group; }
			set { this._group = value; }
		}
		#endregion

		#region RuleTemplate Override
		public override bool Evaluate(Rule rule) {
			string oper = rule.Values["operator"];
			// A null string converts to DateTime.MinValue, and text that is not a date throws
			// FormatException.
			DateTime val = Convert.ToDateTime(rule.Values["date"]);
			return this._fldOperator.Evaluate(DateTime.UtcNow, oper, val);
		}
		#endregion

		#region Fields
		public override Dictionary<string, Field> Fields {
			get {
				if (_fields == null) {
					_fields = new Dictionary<string, Field>();
					this.AddField(this._fldOperator);
					this.AddStringField("date", ekmsg.GetMessage("lbl generic date"), "");
				}
				return _fields;
			}
		}
		private Dictionary<string, Field> _fields;
		#endregion

		#region Text
		public override string Text {
			get { return _text; }
		}
		/// <summary>
		/// Instance field initializers run during construction, so this text is taken in the
		/// language of the request that creates the template.
		/// </summary>
		private string _text = ekmsg.GetMessage("lbl dateonwebserver") + " {operator} {date} " + ekmsg.GetMessage("generic yyyymmdd");
		#endregion

		#region Title
		public override string Title {
			get { return _title; }
		}
		private string _title = ekmsg.GetMessage("tcruletitle date");
		#endregion
	}
}

/*
 * Matches the web server's current day of the month, taken in UTC, against a day number stored in
 * the rule. A NumericOperatorField applies the operator the rule names. The "operator" and "day"
 * fields are built on the first read of Fields and match the keys Evaluate reads.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using System;
	using System.Collections.Generic;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;

	[ExportRuleTemplate(Order = 2120)]
	public class DayOfMonthRuleTemplate: RuleTemplate {
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		private NumericOperatorField _fldOperator;
		private LocalizableValue _group = new LocalizableValue("date", "Date and Time", "tcrulegroup date");

		public DayOfMonthRuleTemplate()
			: base("day") {
			this._fldOperator = new NumericOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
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
			// A null value converts to 0 and non-numeric text throws FormatException. Nothing here
			// checks the 1-31 range shown in Text.
			int day = Convert.ToInt32(rule.Values["day"]);
			// The day comes from UtcNow, so at 23:30 UTC on the 14th the left side is 14 whatever
			// the server's local date is.
			return this._fldOperator.Evaluate(DateTime.UtcNow.Day, oper, day);
		}
		#endregion

		#region Fields
		public override Dictionary<string, Field> Fields {
			get {
				if (_fields == null) {
					_fields = new Dictionary<string, Field>();
					this.AddField(this._fldOperator);
					this.AddNumericField("day", ekmsg.GetMessage("day"), "");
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
		private string _text = ekmsg.GetMessage("lbl dayofmonthonwebserver") + " {operator} {day} (1-31)";
		#endregion

		#region Title
		public override string Title {
			get { return _title; }
		}
		private string _title = ekmsg.GetMessage("tcruletitle dayofmonth");
		#endregion
	}
}

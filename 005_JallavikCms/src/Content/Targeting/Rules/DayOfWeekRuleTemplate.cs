/*
 * Matches the current UTC weekday against one chosen in the rule. Weekdays travel as numeric
 * strings. Both the option values built in Fields and the current day passed to the
 * EnumOperatorField in Evaluate come from GetHashCode on the DayOfWeek enum, so the two sides use
 * the same form.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using System;
	using System.Collections.Generic;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;

	[ExportRuleTemplate(Order = 2110)]
	public class DayOfWeekRuleTemplate: RuleTemplate {
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		private EnumOperatorField _fldOperator;
		private LocalizableValue _group = new LocalizableValue("date", "Date and Time", "tcrulegroup date");

		public DayOfWeekRuleTemplate()
			: base("dayofweek") {
			this._fldOperator = new EnumOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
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
			string val = rule.Values["dayofweek"];
			// For an enum, GetHashCode gives the underlying number. On a Wednesday in UTC the left
			// side is "3", which is compared as text with the stored option value.
			return this._fldOperator.Evaluate(DateTime.UtcNow.DayOfWeek.GetHashCode().ToString(), oper, val);
		}
		#endregion

		#region Fields
		public override Dictionary<string, Field> Fields {
			get {
				if (_fields == null) {
					_fields = new Dictionary<string, Field>();
					this.AddField(this._fldOperator);
					// The display name comes from the message table. The option values run from
					// "0" for Sunday to "6" for Saturday, and each option's third argument is the
					// English day name.
					EnumField dayOfWeek = new EnumField(new LocalizableValue("dayofweek", ekmsg.GetMessage("generic dayofweek"), "day of week"));
					dayOfWeek.Options.Add(new LocalizableValue(DayOfWeek.Sunday.GetHashCode().ToString(), ekmsg.GetMessage("generic sunday"), DayOfWeek.Sunday.ToString()));
					dayOfWeek.Options.Add(new LocalizableValue(DayOfWeek.Monday.GetHashCode().ToString(), ekmsg.GetMessage("generic monday"), DayOfWeek.Monday.ToString()));
					dayOfWeek.Options.Add(new LocalizableValue(DayOfWeek.Tuesday.GetHashCode().ToString(), ekmsg.GetMessage("generic tuesday"), DayOfWeek.Tuesday.ToString()));
					dayOfWeek.Options.Add(new LocalizableValue(DayOfWeek.Wednesday.GetHashCode().ToString(), ekmsg.GetMessage("generic wednesday"), DayOfWeek.Wednesday.ToString()));
					dayOfWeek.Options.Add(new LocalizableValue(DayOfWeek.Thursday.GetHashCode().ToString(), ekmsg.GetMessage("generic thursday"), DayOfWeek.Thursday.ToString()));
					dayOfWeek.Options.Add(new LocalizableValue(DayOfWeek.Friday.GetHashCode().ToString(), ekmsg.GetMessage("generic friday"), DayOfWeek.Friday.ToString()));
					dayOfWeek.Options.Add(new LocalizableValue(DayOfWeek.Saturday.GetHashCode().ToString(), ekmsg.GetMessage("generic saturday"), DayOfWeek.Saturday.ToString()));

					// Added after the operator field, so the operator comes before the day in the
					// dictionary that is built once and kept in _fields.
					AddField(dayOfWeek);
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
		/// {dayofweek} is the key of the enum field added in Fields.
		/// </summary>
		private string _text = ekmsg.GetMessage("lbl dayofweekonwebserver") + " {operator} {dayofweek}";
		#endregion

		#region Title
		public override string Title {
			get { return _title; }
		}
		private string _title = ekmsg.GetMessage("tcruletitle dayofweek");
		#endregion
	}
}

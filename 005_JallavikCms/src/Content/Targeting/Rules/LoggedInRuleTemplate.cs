/*
 * Matches on whether the current user is logged in. The rule carries only an operator. Evaluate
 * reads IsLoggedIn from the user object on each call and lets a BoolOperatorField compare it with
 * the constant true, so the chosen operator alone decides the outcome.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using System.Collections.Generic;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;

	[ExportRuleTemplate(Order = 1600)]
	public class LoggedInRuleTemplate: RuleTemplate {
		/// <summary>
		/// Read from the request in progress on every use, so messages are in that request's
		/// language.
		/// </summary>
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		private BoolOperatorField _fldOperator;

		public LoggedInRuleTemplate()
			: base("loggedin") {
			this._fldOperator = new BoolOperatorField("operator", ekmsg.GetMessage("generic operator"), "");
		}

		#region RuleTemplate Override
		public override bool Evaluate(Rule rule) {
			bool userLoggedIn = ObjectFactory.GetUser().IsLoggedIn;
			string oper = rule.Values["operator"];
			// The right-hand side is always true and there is no value field, which is why Fields
			// holds only the operator.
			return this._fldOperator.Evaluate(userLoggedIn, oper, true);
		}
		#endregion

		#region Fields
		public override Dictionary<string, Field> Fields {
			get {
				if (_fields == null) {
					_fields = new Dictionary<string, Field>();
					this.AddField(this._fldOperator);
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
		/// Built by a field initializer at construction, so it is in the language of the request
		/// current at that moment and is not re-read on later uses.
		/// </summary>
		private string _text = ekmsg.GetMessage("generic user") + " {operator} " + ekmsg.GetMessage("lbl logged in");
		#endregion

		#region Title
		public override string Title {
			get { return _title; }
		}
		private string _title = ekmsg.GetMessage("tcruletitle loggedin");
		#endregion

	}
}

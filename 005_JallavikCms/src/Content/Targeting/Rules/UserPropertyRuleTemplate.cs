/*
 * Abstract base for rule templates built around one user custom property. It stores that property
 * for subclasses and derives the template id, group, Text and Title from it. Subclasses supply
 * Evaluate and Fields, and the boolean and date variants replace Text.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using Jallavik.Cms;
	using Jallavik.Cms.Common;
	using Jallavik.Cms.User;

	public abstract class UserPropertyRuleTemplate: RuleTemplate {
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		protected UserCustomPropertyData _customProperty;
		private LocalizableValue _group;
		private string _text;
		private string _title;

		/// <summary>
		/// The id joins "userProperty" with the property's ID, so a property with ID 42 gives
		/// "userProperty42".
		/// </summary>
		public UserPropertyRuleTemplate(UserCustomPropertyData customProperty): base("userProperty" + customProperty.ID.ToString()) {
			this._customProperty = customProperty;
			this._group = new LocalizableValue("userProperties", "User Properties", "tcrulegroup userproperties");
			this._text = string.Format(ekmsg.GetMessage("lbl users") + " {0} {{operator}} {{value}}", base.EscapeRuleText(this._customProperty.Name));
			// Title uses the raw property name, while Text uses the escaped one.
			this._title = string.Format(ekmsg.GetMessage("lbl users") + " {0}...", this._customProperty.Name);
		}

		#region Group
		public override LocalizableValue Group {
			get { return this._group; }
			set { this._group = value; }
		}
		#endregion

		#region Text
		public override string Text {
			get {
				return this._text;
			}
		}
		#endregion

		#region Title
		public override string Title {
			get {
				return this._title;
			}
		}
		#endregion
	}
}

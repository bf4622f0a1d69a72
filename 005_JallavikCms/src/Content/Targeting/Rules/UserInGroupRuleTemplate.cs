/*
 * Matches when the current user belongs to the user group chosen in the rule. The group list is
 * fetched once per instance, sorted by name ascending. It drives Enabled and the options of the
 * "group" field, each keyed by group Id. Evaluate parses that Id and calls IsUserInGroup for the
 * current user.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using System.Collections.Generic;
	using System.Linq;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;

	[ExportRuleTemplate(Order = 1700)]
	public class UserInGroupRuleTemplate: RuleTemplate {
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		public UserInGroupRuleTemplate()
			: base("group") {
		}

		#region RuleTemplate Override
		public override bool Enabled {
			get { return this.UserGroups != null && this.UserGroups.Length > 0; }
		}

		public override bool Evaluate(Rule rule) {
			string groupId = rule.Values["group"];
			long grpId = 0L;
			// Non-numeric or empty values skip the API call and return false.
			if (long.TryParse(groupId, out grpId)) {
				User.IUserGroup ugApi = ObjectFactory.GetUserGroup();
				// User Id goes first and group Id second.
				return ugApi.IsUserInGroup(ugApi.RequestInformation.UserId, grpId);
			}
			return false;
		}
		#endregion

		#region Fields
		public override Dictionary<string, Field> Fields {
			get {
				if (_fields == null) {
					_fields = new Dictionary<string, Field>();
					List<LocalizableValue> opts = new List<LocalizableValue>(this.UserGroups.Length);

					foreach (UserGroupData userGroup in this.UserGroups) {
						string locKey = "";
						// Only the display text changes here. Three built-in group names get a
						// localized label, and any other group shows its stored name. The raw name
						// is always passed as the third argument.
						switch (userGroup.Name) {
							case "Administrators": //special group
								locKey = ekmsg.GetMessage("generic administrators");
								break;
							case "All_Members": //special group
								locKey = ekmsg.GetMessage("generic allmembers");
								break;
							case "Everyone": //special group
								locKey = ekmsg.GetMessage("generic everyone");
								break;
							default: //normal group
								locKey = userGroup.Name;
								break;
						}
						// The option value is the group Id as text, the form Evaluate parses back
						// with long.TryParse.
						opts.Add(new LocalizableValue(userGroup.Id.ToString(), locKey, userGroup.Name));
					}
					this._fields.Add("group", new EnumField(new LocalizableValue("group", ekmsg.GetMessage("generic group"), "group"), opts));
				}
				return _fields;
			}
		}
		Dictionary<string, Field> _fields;
		#endregion

		#region Text
		public override string Text {
			get { return _text; }
		}
		private string _text = ekmsg.GetMessage("lbl useringroup") + " {group}";
		#endregion

		#region Title
		public override string Title {
			get { return _title; }
		}
		private string _title = ekmsg.GetMessage("tcruletitle useringroup");
		#endregion

		#region Protected properties
		/// <summary>
		/// The available user groups
		/// </summary>
		protected virtual UserGroupData[] UserGroups {
			get {
				if (this._userGroups == null) {
					User.IUserGroup ugApi = ObjectFactory.GetUserGroup();
					UserGroupCriteria criteria = new UserGroupCriteria(UserGroupProperty.Name, EkEnumeration.OrderByDirection.Ascending);
					criteria.PagingInfo = new PagingInfo(99999);
					// Cached in _userGroups, so groups added after the first read are not seen by
					// this instance.
					this._userGroups = ugApi.GetList(criteria).ToArray();
				}
				return this._userGroups;
			}
		}
		private UserGroupData[] _userGroups;
		#endregion
	}
}

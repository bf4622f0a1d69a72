/*
 * Matches when the current user belongs to the community group chosen in the rule. All community
 * groups are read once per instance, sorted by name ascending. They decide Enabled and supply the
 * options of the single "community" field, whose values are group Ids. Evaluate parses that Id and
 * asks the community group API about membership.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using System.Collections.Generic;
	using System.Linq;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;

	[ExportRuleTemplate(Order = 1800)]
	public class UserInCommunityRuleTemplate: RuleTemplate {
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		public UserInCommunityRuleTemplate()
			: base("community") {
		}

		#region RuleTemplate Override
		public override bool Enabled {
			// Both checks count: a null list and an empty list each make the template disabled.
			get { return this.CommGroups != null && this.CommGroups.Length > 0; }
		}

		public override bool Evaluate(Rule rule) {
			string communityId = rule.Values["community"];
			long communityGroupId = 0L;
			// An empty or non-numeric value fails TryParse, and the rule is false without any API
			// call.
			if (long.TryParse(communityId, out communityGroupId)) {

				Community.ICommunityGroup ugApi = ObjectFactory.GetCommunityGroup();
				// Group Id comes first and user Id second here, the reverse of the argument order
				// in the user-group template's call.
				return ugApi.IsGroupUser(communityGroupId, ugApi.RequestInformation.UserId);
			}
			return false;
		}
		#endregion

		#region Fields
		public override Dictionary<string, Field> Fields {
			get {
				if (_fields == null) {
					_fields = new Dictionary<string, Field>();
					List<LocalizableValue> opts = new List<LocalizableValue>(this.CommGroups.Length);

					foreach (CommunityGroupData commGroup in this.CommGroups) {
						opts.Add(new LocalizableValue(commGroup.GroupId.ToString(), commGroup.Name));
					}

					this._fields.Add("community", new EnumField(new LocalizableValue("community", ekmsg.GetMessage("generic community"), "community"), opts));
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
		private string _text = ekmsg.GetMessage("lbl userincommunity") + " {community}";
		#endregion

		#region Title
		public override string Title {
			get { return _title; }
		}
		private string _title = ekmsg.GetMessage("tcruletitle userincommunity");
		#endregion

		#region Protected properties
		/// <summary>
		/// The available community groups
		/// </summary>
		protected virtual CommunityGroupData[] CommGroups {
			get {
				if (this._commGroups == null) {
					Community.ICommunityGroup cgApi = ObjectFactory.GetCommunityGroup();
					CommunityGroupRequest crit = new CommunityGroupRequest();
					crit.SortBy = Common.EkEnumeration.CommunityGroupSortBy.NameAsc;
					// crit is passed by ref, so the call may change the request object. The result
					// is cached in _commGroups for this instance's lifetime.
					this._commGroups = cgApi.GetAllGroups(ref crit).ToArray();
				}
				return this._commGroups;
			}
		}
		private CommunityGroupData[] _commGroups;
		#endregion
	}
}

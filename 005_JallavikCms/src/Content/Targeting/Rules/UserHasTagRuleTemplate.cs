/*
 * Matches when the current user carries the tag chosen in the rule. The list of user-type tags is
 * fetched once per instance, sorted ascending by tag. It drives Enabled, which is false when no
 * such tags exist, and Fields, which turns each tag into an option whose value is its Id. Evaluate
 * then looks that Id up among the tags attached to the current user.
 */
namespace Jallavik.Cms.Content.Targeting.Rules {
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;

	[ExportRuleTemplate(Order = 1900)]
	public class UserHasTagRuleTemplate: RuleTemplate {
		private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
		private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }

		public UserHasTagRuleTemplate()
			: base("tag") {
		}

		#region RuleTemplate Override
		public override bool Enabled {
			get {
				return this.UserTags != null && this.UserTags.Length > 0;
			}
		}

		public override bool Evaluate(Rule rule) {
			// Null converts to 0 and non-numeric text throws FormatException.
			long tagId = Convert.ToInt64(rule.Values["tag"]);

			Community.ITag api = ObjectFactory.GetTag();
			// The user's own tags are read afresh on every call, unlike the cached UserTags list,
			// and the first Id match returns true.
			TagData[] userTags = api.GetObjectTags(api.RequestInformation.UserId, EkEnumeration.CMSObjectTypes.User).ToArray();
			foreach (TagData currentTag in userTags) {
				if (tagId == currentTag.Id) {
					return true;
				}
			}
			return false;
		}
		#endregion

		#region Fields
		public override Dictionary<string, Field> Fields {
			get {
				if (_fields == null) {
					_fields = new Dictionary<string, Field>();
					// Reading UserTags here fills the cache on first use. There is no operator
					// field, so a rule can only test for the presence of one tag.
					List<LocalizableValue> opts = new List<LocalizableValue>(this.UserTags.Length);

					foreach (TagData tag in this.UserTags) {
						opts.Add(new LocalizableValue(tag.Id.ToString(), tag.Text));
					}
					this._fields.Add("tag", new EnumField(new LocalizableValue("tag", "tag", "generic tag"), opts));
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
		private string _text = ekmsg.GetMessage("userhastag") + " {tag}";
		#endregion

		#region Title
		public override string Title {
			get { return _title; }
		}
		private string _title = ekmsg.GetMessage("tcruletitle userhastag");
		#endregion

		#region Protected properties
		/// <summary>
		/// The available user tags
		/// </summary>
		protected virtual TagData[] UserTags {
			get {
				if (this._userTags == null) {
					Community.ITag api = ObjectFactory.GetTag();
					TagRequestData request = new TagRequestData();
					request.TagTypes = TagTypes.User;
					request.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
					request.OrderBy = TagOrderBy.Tag;
					int totalUsage;
					this._userTags = api.GetTags(request, out totalUsage).ToArray();
				}
				return this._userTags;
			}
		}
		private TagData[] _userTags;
		#endregion
	}
}

/*
 * Plain data for one membership catalog entry: the author group and member group it grants, with
 * their names. Ids start at 0 and names start empty; the membership provider treats an author
 * group id of 0 as no author group.
 */
namespace Jallavik.Cms.Commerce.Subscriptions {
    public class MembershipSubscriptionInfo {
        private long _entryId = 0;
        private long _authorgroupId = 0;
        private long _membergroupId = 0;
        private string _authorgroupName = "";
        private string _membergroupName = "";

        public MembershipSubscriptionInfo() {
        }

        public long EntryId {
            get {
                return _entryId;
            }
            set{
                _entryId = value;
            }
        }

        public long AuthorGroupId {
            get {
                return _authorgroupId;
            }
            set{
                _authorgroupId = value;
            }
        }

        public string AuthorGroupName {
            get {
                return _authorgroupName;
            }
            set {
                _authorgroupName = value;
            }
        }
        
        public long MemberGroupId {
            get {
                return _membergroupId;
            }
            set {
                _membergroupId = value;
            }
      }

        public string MemberGroupName {
            get {
                return _membergroupName;
            }
            set {
                _membergroupName = value;
            }
        }

        /// <summary>
        /// Requires a member group id above zero and an author group id of zero or more. Examples:
        /// member 5 with author 0 is valid; member 0 is not; member 5 with author -1 is not.
        /// </summary>
        public bool IsValid() {
            if (MemberGroupId <= 0 || AuthorGroupId < 0) {
                return false;
            }
            return true;
        }
    } // end class MembershipSubscriptionInfo
} // end namespace Jallavik.Cms.Commerce.Subscriptions

/*
 * Handles community micro-messages and their replies, sitting between callers and a MicroMessageRW
 * data layer that is created lazily for the current request. Most public methods first check that
 * the Community feature is licensed and return an empty or default result when it is not. Each
 * then works out whether the caller is an admin, builds filter criteria or picks a data-layer
 * query, and passes the admin flag along with the call. Adding runs in this order: fill in the
 * user, validate, stamp the site, run the strategies' before-add hooks, validate again, insert,
 * then run the after-add hooks. Deleting runs the before-delete hooks, loads the message, checks
 * author or admin rights, deletes, then runs the after-delete hooks.
 */
namespace Jallavik.Cms.Community {
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Reflection;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.DataIO.LicenseManager;
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.User;

    /// <summary>
    /// Each instance is bound to one EkRequestInformation, and its caller id is the default
    /// identity for every permission decision in the class.
    /// </summary>
    public class MicroMessageBL : CmsBusinessObject, IMicroMessage {
        #region Constructors

        public MicroMessageBL() {
        }

        public MicroMessageBL(Jallavik.Cms.Common.EkRequestInformation requestInformation)
            : base(requestInformation) {
        }

        #endregion

        #region Properties
        /// <summary>
        /// Created on first use by GetEkContentInstance and reused for role checks in IsUserAdmin.
        /// </summary>
        Jallavik.Cms.Content.EkContent _EkContent;
        MicroMessageRW _microMessageDal;
        CommunityResourceManager _CommunityResourceManager;

        /// <summary>
        /// Lazily builds the data-access object on first use. Delete reads the backing field
        /// directly, which works because its earlier GetItem call has already gone through this
        /// property.
        /// </summary>
        MicroMessageRW MicroMessageDal {
            get {
                if (_microMessageDal == null) {
                    _microMessageDal = new Community.MicroMessageRW(this.RequestInformation);
                }
                return _microMessageDal;
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Passes the criteria through unchanged, so unlike the private overload below it adds no
        /// site filter. The caller's admin status decides what the data layer returns.
        /// </summary>
        public List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria) {
            if (!IsLicensed(RequestInformation)) {
                return new List<MicroMessageData>();
            }
            bool isAdmin = IsUserAdmin(this.RequestInformation.CallerId);


            return GetList(criteria, isAdmin, this.RequestInformation.CallerId);
        }
        /// <summary>
        /// Explicit interface implementation that forwards to GetList. The ref parameter is never
        /// reassigned, so the caller's reference stays the same.
        /// </summary>
        List<MicroMessageData> IMicroMessage.GetListRef(ref Criteria<MicroMessageProperty> criteria) {
            return GetList(criteria);         
        }

        /// <summary>
        /// Adds a SiteId filter for the current site only when the criteria do not already filter
        /// on SiteId, so a site set by the caller is kept.
        /// </summary>
        private List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria, long callerUserID) {
            if (!IsLicensed(RequestInformation)) {
                return new List<MicroMessageData>();
            }
            long siteId =  MicroMessageDal.GetSiteId();
            bool isAdmin = IsUserAdmin(callerUserID);

            if (criteria.FindFieldFilter(MicroMessageProperty.SiteId) == null)
                criteria.AddFilter(MicroMessageProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
            return GetList(criteria, isAdmin, callerUserID);
        }

        private List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria, bool isAdmin, long callerUserID) {
            if (!IsLicensed(RequestInformation)) {
                return new List<MicroMessageData>();
            }
            return MicroMessageDal.GetList(criteria, isAdmin, callerUserID);
        }

        /// <summary>
        /// Runs a full-text search over the current site. Admins get the admin search, and everyone
        /// else gets a search scoped to their own caller id.
        /// </summary>
        public List<MicroMessageData> GetSearchList(PagingInfo paging, string searchText) {
            
        
            // Keeps the raw input because searchText is overwritten by the parsed query, and the
            // error message below must quote what the user typed.
            string SearchTextAddTick = searchText;

            try
            {
                if (!IsLicensed(RequestInformation))
                {
                    return new List<MicroMessageData>();
                }
                bool isAdmin;
                var siteId = MicroMessageDal.GetSiteId();
                long CallerUserID = RequestInformation.CallerId;
                
                isAdmin = IsUserAdmin(CallerUserID);
                // Rewrites the input into an "and"-joined word list. If every word was dropped as
                // an operator, the result is empty and no query is run.
                searchText = ParseSearchQuery(searchText);

                if (string.IsNullOrEmpty(searchText))
                    return new List<MicroMessageData>();

                if (isAdmin)
                {
                    return MicroMessageDal.GetSearchAdminList(paging, searchText, siteId);
                }
                else
                {
                    return MicroMessageDal.GetSearchUserList(paging, searchText, siteId, CallerUserID);
                }
            }
            catch (SqlException ex)
            {
                if (ex.Number == 7630)
                {//7630 - Full-text query too complex. Simplify the query.
                    // Turns this SQL error into a general exception that quotes the original
                    // search text. Any other SqlException is rethrown unchanged with its stack
                    // trace.
                    throw new Exception(Errors.MicroMsg_SearchError + " '" + SearchTextAddTick + "'");
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Returns one user's top-level messages, newest first. The result is empty unless the
        /// caller may view that user's messages.
        /// </summary>
        public List<MicroMessageData> GetUserMessageList(PagingInfo paging, long userId) {

            if (!IsLicensed(RequestInformation)) {
                return new List<MicroMessageData>();
            }
            bool isAdmin;

            long siteId =  MicroMessageDal.GetSiteId();
            long CallerUserID = RequestInformation.CallerId;
            if (!IsAllowedToView(userId, CallerUserID))
            {
                return new List<MicroMessageData>();
            }
            isAdmin = IsUserAdmin(CallerUserID);
            // A caller reading their own messages is given the admin flag for the data-layer
            // query.
            if (isAdmin == false) {
                if (userId == CallerUserID)
                    isAdmin = true;
            }
            
            Criteria<MicroMessageProperty> microMessageCriteria = new Criteria<MicroMessageProperty>(MicroMessageProperty.DateCreated, EkEnumeration.OrderByDirection.Descending);
            microMessageCriteria.AddFilter(MicroMessageProperty.UserId, CriteriaFilterOperator.EqualTo, userId);
            microMessageCriteria.AddFilter(MicroMessageProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
            // A ParentMessageId of 0 marks a top-level message, so replies are left out of this
            // list.
            microMessageCriteria.AddFilter(MicroMessageProperty.ParentMessageId, CriteriaFilterOperator.EqualTo, 0);
            microMessageCriteria.PagingInfo = paging;           
            return MicroMessageDal.GetList(microMessageCriteria, isAdmin, CallerUserID);
        }
        
        /// <summary>
        /// Admins see every top-level message on the site, newest first. Non-admins get the data
        /// layer's per-user query for userId, with no caller id passed.
        /// </summary>
        public List<MicroMessageData> GetTimeLineMessageList(PagingInfo paging, long userId) {
            if (!IsLicensed(RequestInformation)) {
                return new List<MicroMessageData>();
            }
             
            long siteId =  MicroMessageDal.GetSiteId();

            long CallerUserID = RequestInformation.CallerId;
            if (IsUserAdmin(CallerUserID))
            {
                Criteria<MicroMessageProperty> microMessageCriteria = new Criteria<MicroMessageProperty>(MicroMessageProperty.DateCreated, EkEnumeration.OrderByDirection.Descending);
                microMessageCriteria.AddFilter(MicroMessageProperty.ParentMessageId, CriteriaFilterOperator.EqualTo, 0);
                microMessageCriteria.AddFilter(MicroMessageProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);

                microMessageCriteria.PagingInfo = paging;
                return MicroMessageDal.GetList(microMessageCriteria, true, CallerUserID);
            }
            else
            {
                return MicroMessageDal.GetUserMessageList(paging, siteId, userId);
            }
        }
        
        /// <summary>
        /// Admins get all top-level messages on the site. Other callers must pass IsAllowedToView,
        /// and then get the data layer's colleague query for userId as seen by the caller.
        /// </summary>
        public List<MicroMessageData> GetColleagueMessageList(PagingInfo paging, long userId) {

            if (!IsLicensed(RequestInformation)) {
                return new List<MicroMessageData>();
            }
            bool isAdmin;

            long siteId =  MicroMessageDal.GetSiteId();
            long CallerUserID = RequestInformation.CallerId;
            CallerUserID = RequestInformation.CallerId;
            isAdmin = IsUserAdmin(CallerUserID);
            // Admins skip the view check entirely, because the condition short-circuits on
            // isAdmin.
            if (!isAdmin && !IsAllowedToView(userId, CallerUserID))
            {
                return new List<MicroMessageData>();
            }
            if (isAdmin) {
                Criteria<MicroMessageProperty> microMessageCriteria = new Criteria<MicroMessageProperty>(MicroMessageProperty.DateCreated, EkEnumeration.OrderByDirection.Descending);
                microMessageCriteria.AddFilter(MicroMessageProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
                microMessageCriteria.AddFilter(MicroMessageProperty.ParentMessageId, CriteriaFilterOperator.EqualTo, 0);
                microMessageCriteria.PagingInfo = paging;
                // In this admin branch userId, not the caller id, is passed as the caller to the
                // data layer.
                return MicroMessageDal.GetList(microMessageCriteria, true, userId); 
            }
            else {
                return MicroMessageDal.GetColleagueMessageList(paging, siteId, userId, CallerUserID);
            }
        }

        /// <summary>
        /// Filters only by Id, so it is not limited to the current site. Returns null when nothing
        /// matches, but returns an empty MicroMessageData when unlicensed, so a null check alone
        /// does not detect the unlicensed case.
        /// </summary>
        private MicroMessageData GetItem(long id, long callerUserID) {
            if (!IsLicensed(RequestInformation)) {
                return new MicroMessageData();
            }
            bool isAdmin = IsUserAdmin(callerUserID);

            Criteria<MicroMessageProperty> criteria = new Criteria<MicroMessageProperty>();
            criteria.AddFilter(MicroMessageProperty.Id, CriteriaFilterOperator.EqualTo, id);
            List<MicroMessageData> dataList = GetList(criteria, isAdmin, callerUserID);
            if (dataList.Count > 0) {
                return dataList[0];
            }
            return (null);
        }

        public MicroMessageData GetItem(long id) {
            if (!IsLicensed(RequestInformation)) {
                return new Jallavik.Cms.MicroMessageData();
            }
            return GetItem(id, this.RequestInformation.CallerId);
        }

        /// <summary>
        /// Returns null when unlicensed, otherwise the same object after insertion.
        /// </summary>
        public MicroMessageData Add(MicroMessageData data) {
            if (!IsLicensed(RequestInformation)) {
                return (null);
            }
            bool isAdmin = IsUserAdmin(this.RequestInformation.CallerId);
            // This must run before validation. For example, UserId 0 with caller 42 becomes 42;
            // with caller 0 it stays 0, and ValidateItem then throws "User Id cannot be zero."
            FixNullUserId(data);
            // Permission check against the real caller, which lets an admin post on behalf of
            // another user.
            ValidateItem(EkEnumeration.EditMode.Add, data, null, this.RequestInformation.CallerId, isAdmin);

            data.SiteId = MicroMessageDal.GetSiteId();

            // Strategies receive the same object and may change it, so validation runs again after
            // them.
            OnBeforeAdd(data);
            // Passing data.UserId as the caller makes the on-behalf rule pass trivially. The
            // second check therefore only re-tests a non-zero UserId, non-empty text, and a
            // positive user id after the strategies ran.
            ValidateItem(EkEnumeration.EditMode.Add, data, null, data.UserId, false);

            MicroMessageDal.InsertData(data);
            OnAfterAdd(data);
            return (data);
        }

        public void Delete(long id) {
            if (!IsLicensed(RequestInformation)) {
                return;
            }
            Delete(id, this.RequestInformation.CallerId);
        }

        /// <summary>
        /// For an id that does not exist, the before-delete hooks still run, but nothing is
        /// validated or deleted and the after-delete hooks are not raised.
        /// </summary>
        private void Delete(long id, long callerUserId) {
            if (!IsLicensed(RequestInformation)) {
                return;
            }
            MicroMessageData existingMessage = new MicroMessageData();
            bool isAdmin = IsUserAdmin(callerUserId);
            OnBeforeDelete(id, callerUserId);
            // Looks up the message using the request's caller id rather than callerUserId. The
            // public Delete passes the same value, so the two agree.
            existingMessage = GetItem(id);
            if (existingMessage != null) {
                // The author of a reply's parent message may delete the reply. For example, reply
                // 50 under message 10 by user 7 can be deleted by user 7 even though someone else
                // wrote it.
                if (existingMessage.ParentMessageId > 0 && _microMessageDal.GetParentUserId(existingMessage.ParentMessageId) == callerUserId) {
                    isAdmin = true;
                }
                ValidateItem(EkEnumeration.EditMode.Delete, null, existingMessage, callerUserId,isAdmin);
                MicroMessageDal.DeleteData(id);
                OnAfterDelete(id, callerUserId);
            }
        }

        /// <summary>
        /// Returns every reply to the parent without a site filter or a sort order, visible as
        /// decided by the caller's admin status.
        /// </summary>
        public List<MicroMessageData> GetReplyList(long parentMessageId) {
            if (!IsLicensed(RequestInformation)) {
                return new List<MicroMessageData>();
            }
            bool isAdmin;
            long callerUserID = this.RequestInformation.CallerId;
            Criteria<MicroMessageProperty> microMessageCriteria = new Criteria<MicroMessageProperty>();
            isAdmin = IsUserAdmin(callerUserID);
            microMessageCriteria.AddFilter(MicroMessageProperty.ParentMessageId, CriteriaFilterOperator.EqualTo, parentMessageId);
            return MicroMessageDal.GetList(microMessageCriteria, isAdmin, callerUserID);
        }

        /// <summary>
        /// Creates a reply owned by the caller. It throws for parent id 0 or an unknown parent;
        /// since Add applies the full validation, empty text is also rejected.
        /// </summary>
        public void AddReply(long parentMessageId, string message) {
            if (!IsLicensed(RequestInformation)) {
                return;
            }
            long callerUserID = this.RequestInformation.CallerId;
            MicroMessageData data = new MicroMessageData();
            if (parentMessageId == 0) {
                throw new System.ArgumentException("Message Id cannot be zero.");
            }
            if (GetItem(parentMessageId) != null) {
                data.ParentMessageId = parentMessageId;
                data.MessageText = message;
                data.UserId = callerUserID;
                Add(data);
            }
            else {
                throw new CmsException(base.GetMessage("invalid parent message id"));
            }
        }

        /// <summary>
        /// Checks in this order: the two built-in system accounts, membership in group 1, then the
        /// CommunityAdmin role. It returns on the first match and creates a fresh EkUserRW on each
        /// call.
        /// </summary>
        private bool IsUserAdmin(long argUserId) {
            EkUserRW rwUser = new Jallavik.Cms.DataIO.EkUserRW(this.RequestInformation);

            bool isMember = false;
            Jallavik.Cms.Content.EkContent contentObj = this.GetEkContentInstance;

            //Handle system users first.
            if (argUserId == EkConstants.InternalAdmin) { return true; }
            if (argUserId == EkConstants.BuiltIn) { return true; }

            isMember = rwUser.IsAGroupMember(argUserId, 1); //Administrator
            if (isMember) { return isMember; }

            isMember = contentObj.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommunityAdmin, argUserId, false);  //Administrator Role
            return isMember;
        }

        /// <summary>
        /// Asks the content data layer whether the two users are friends.
        /// </summary>
        private bool IsColleague(long userId, long friendId) {
            EkContentRW DataRw = new EkContentRW(RequestInformation);
            return DataRw.IsFriendForUser(userId, friendId);
        }

        private Jallavik.Cms.Content.EkContent GetEkContentInstance {
            get {
                if (_EkContent == null)
                {
                    _EkContent = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
                }
                return _EkContent;
            }
        }
        

        /// <summary>
        /// Every licensed path depends on the Community feature flag for the current request.
        /// </summary>
        private static bool IsLicensed(Jallavik.Cms.Common.EkRequestInformation requestInfo) {            
            return Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(requestInfo, Feature.Community);
        }

        /// <summary>
        /// Grants access on the first rule that matches: self, admin, a data-layer view permission,
        /// then friendship. The !fIsAllowed guards skip the later database calls once access is
        /// granted.
        /// </summary>
        private bool IsAllowedToView(long userId, long viewerId)
        {
            bool fIsAllowed = false;

            // Users can always see their own timeline.
            if (userId == viewerId)
            {
                fIsAllowed = true;
            }

            if ((!fIsAllowed) && IsUserAdmin(viewerId))
            {
                fIsAllowed = true;
            }

            if ((!fIsAllowed) && MicroMessageDal.CanViewMicroMessages(userId, viewerId))
            {
                fIsAllowed = true;
            }

            if ((!fIsAllowed) && IsColleague(userId, viewerId))
            {
                fIsAllowed = true;
            }

            return fIsAllowed;
        }

        /// <summary>
        /// Drops the words "and" and "or" in any case, drops any word starting with &amp; or |, and
        /// joins the rest with " and ". For example, "cats OR dogs &amp;x fish" becomes "cats and
        /// dogs and fish". Only spaces split words.
        /// </summary>
        private static string ParseSearchQuery(string InputString)
        {
            var Result = string.Empty;
            char[] WhiteSpaceDelimiters = { ' ' };
            char[] AndDelimiter = { ' ', 'a', 'n', 'd', ' ' };

            var Words = new List<string>();

            //split by white space
            foreach (string Text in InputString.Split(WhiteSpaceDelimiters, StringSplitOptions.RemoveEmptyEntries))
            {
                string Word = Text.Trim();

                //remove all "and" & "&" & "or" & "|"
                if (Word.ToLower() != "and" && Word.ToLower() != "or" &&
                    !Word.StartsWith("&") && !Word.StartsWith("|"))
                {
                    Words.Add(Word);
                }
            }

            //construct result
            int count = 0;
            foreach (string Word in Words)
            {
                count++;

                // The last word is appended without a trailing " and ", so one surviving word is
                // returned on its own.
                if (count == Words.Count) //last word
                {
                    Result += Word;
                }
                else
                {
                    Result = Result + Word + " and ";
                }
            }

            return Result;
        }

        /// <summary>
        /// Fills in the caller as author only when the message has no author and the caller id is
        /// positive. A non-zero UserId is never overwritten.
        /// </summary>
        private void FixNullUserId(MicroMessageData data)
        {
            if (data.UserId == 0 && this.RequestInformation.CallerId > 0)
            {
                data.UserId = this.RequestInformation.CallerId;
            }
        }

        /// <summary>
        /// Unlike the other methods, this throws when unlicensed. Otherwise it passes the author,
        /// text, control type as an int, time span and parent id to the data layer.
        /// </summary>
        public bool IsSpam(EkEnumeration.MicroMessageSpamControlType spamControlType, int SpamTimeSpan, MicroMessageData data)
        {
            if (!IsLicensed(RequestInformation))
            {
                throw new Exception("");
            }
            return MicroMessageDal.IsSpam(data.UserId, data.MessageText, (int)spamControlType, SpamTimeSpan, data.ParentMessageId);
        }


        /// <summary>
        /// Returns 0 when the feature is unlicensed.
        /// </summary>
        public Int64 GetSiteId()
        {
            if (!IsLicensed(RequestInformation))
            {
                return 0;
            }
            return MicroMessageDal.GetSiteId();
        }

        /// <summary>
        /// Has no license check, so it always asks the data layer.
        /// </summary>
        public bool IsFullTextSearchInstalled()
        {
            return MicroMessageDal.IsFullTextSearchInstalled();
        }

        #endregion // Public Methods

        #region Events

        /// <summary>
        /// Fetched again from ObjectFactory under the "MicroMessage" key each time it is read, so
        /// every hook call gets a new list.
        /// </summary>
        protected List<Jallavik.Cms.Extensibility.MicroMessageStrategy> StrategyList
        {
            get { return ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.MicroMessageStrategy>("MicroMessage"); }
        }
        /// <summary>
        /// Each strategy gets its own event args, and CheckCancelAction is called with this
        /// method's name, "OnBeforeAdd", right after that strategy runs and before the next one.
        /// </summary>
        protected void OnBeforeAdd(MicroMessageData data)
        {
            foreach (Jallavik.Cms.Extensibility.MicroMessageStrategy obj in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs();
                obj.OnBeforeAdd(data, cmsEventArgs);
                obj.CheckCancelAction(MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// After-add hooks get fresh args with no cancel check, since the insert has already
        /// happened.
        /// </summary>
        protected void OnAfterAdd(MicroMessageData data)
        {
            foreach (Jallavik.Cms.Extensibility.MicroMessageStrategy obj in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs();
                obj.OnAfterAdd(data, cmsEventArgs);
            }
        }

        /// <summary>
        /// The event args carry the caller id, and the same per-strategy cancel check as
        /// OnBeforeAdd is applied under the name "OnBeforeDelete".
        /// </summary>
        protected void OnBeforeDelete(long messageId, long callerUserId) {
            foreach (Jallavik.Cms.Extensibility.MicroMessageStrategy obj in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(callerUserId);
                obj.OnBeforeDelete(messageId, cmsEventArgs);
                obj.CheckCancelAction(MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Runs only after the row is deleted, with no cancel check.
        /// </summary>
        protected void OnAfterDelete(long messageId, long callerUserId) {
            foreach (Jallavik.Cms.Extensibility.MicroMessageStrategy obj in this.StrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(callerUserId);
                obj.OnAfterDelete(messageId, cmsEventArgs);
            }
        }
        #endregion

        #region Validations

        /// <summary>
        /// Only Add and Delete are handled, and other modes pass without checks. Add reads newRow
        /// and Delete reads oldRow, so the row not used by the mode may be null.
        /// </summary>
        private void ValidateItem(Jallavik.Cms.Common.EkEnumeration.EditMode mode, MicroMessageData newRow, MicroMessageData oldRow, long callerUserId, bool isAdmin)
        {
            if (mode == EkEnumeration.EditMode.Add) {
                if (newRow.UserId == 0) {
                    throw new System.ArgumentException("User Id cannot be zero.");
                }
                if (string.IsNullOrEmpty(newRow.MessageText)) {
                    throw new System.ArgumentException("Message text cannot be empty.");
                }
                // A caller id of zero or below cannot post, even when a user id was supplied.
                if (callerUserId <= 0) {
                    throw new CmsException(base.GetMessage("com: user does not have permission"));
                }	
                // Only an admin may post a message on behalf of another user:
                if (isAdmin != true && newRow.UserId != callerUserId) {
                    throw new CmsException(base.GetMessage("com: user does not have permission"));
                }
            }
            if (mode == EkEnumeration.EditMode.Delete) {
                // Only the message author or an admin should be able to delete a message:
                if (isAdmin != true && oldRow.UserId != callerUserId) {
                    throw new System.ArgumentException("User does not have sufficient permissions.");
                }
                // These data checks run after the permission check, so a non-admin may see the
                // permission error before a missing-data error.
                if (oldRow.UserId == 0) {
                    throw new System.ArgumentException("UserId data is required.");
                }
                if (oldRow.Id == 0) {
                    throw new System.ArgumentException("Message Id cannot be Zero.");
                }
            }
        }
        #endregion
    }
}

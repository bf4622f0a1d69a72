/*
 * Manages ratings of CMS objects for the current request, checking permissions and setting the
 * moderation state before passing work to a lazily created RatingDal. Add and Update validate the
 * rating, read the site ID from the site variables and set RatingState according to whether the
 * caller counts as a membership user; an anonymous caller (UserId 0) also counts as one. Update
 * and Delete notify each configured RatingStrategy after the data layer call returns, but Add does
 * not. GetList limits membership users to approved ratings, and both Purge overloads require a
 * privileged caller and a date range that ends no later than now.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community.Data;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.BusinessObjects.Community
{
    using DataContracts = Jallavik.Cms;

    public class RatingManager : CmsBusinessObject, Jallavik.Cms.Community.IRatingManager
    {
        #region private member variables

        RatingDal _ratingDal;
        /// <summary>
        /// Strategies loaded once under the "Rating" key and shared by both notification helpers.
        /// </summary>
        List<RatingStrategy> _strategyList;
        #endregion

        #region privates

        /// <summary>
        /// Created on first use from RequestInformation and then reused.
        /// </summary>
        private RatingDal RatingDal
        {
            get
            {
                if (_ratingDal == null)
                    _ratingDal = new RatingDal(this.RequestInformation);

                return _ratingDal;

            }
        }

        /// <summary>
        /// Implements a Lazy load for this strategy collection.
        /// </summary>
        protected List<RatingStrategy> StrategyList
        {
            get
            {
                if (_strategyList == null)
                {
                    _strategyList = ObjectFactory.GetStrategyList<RatingStrategy>("Rating");
                }
                return _strategyList;
            }
        }
        /// <summary>
        /// Each strategy gets its own CmsEventArgs built from the rating id. A strategy that throws
        /// ends the loop, so the strategies after it are not notified.
        /// </summary>
        protected void OnAfterDeleteRating(long id)
        {
            foreach (RatingStrategy Strategy in StrategyList)
            {
                CmsEventArgs deletedEventArgs = new CmsEventArgs(id, RequestInformation);
                Strategy.OnAfterDeleteRating(id, deletedEventArgs);
            }
        }

        /// <summary>
        /// Same pattern as OnAfterDeleteRating, passing the updated data and its Id.
        /// </summary>
        protected void OnAfterUpdateRating(RatingData data)
        {
            foreach (RatingStrategy Strategy in StrategyList)
            {
                CmsEventArgs deletedEventArgs = new CmsEventArgs(data.Id, RequestInformation);
                Strategy.OnAfterUpdateRating(data, deletedEventArgs);
            }
        }
        
        #endregion

        #region constructors and initializers

		/// <summary>
		/// Private, so every instance from outside is built with request information.
		/// </summary>
		private RatingManager() : base() { }

        public RatingManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

		#endregion

		#region IRatingManager Members

		public DataContracts.RatingData Add(DataContracts.RatingData ratingData)
        {
            Log.WriteStartMethod();
			this.ValidateDataObject(ratingData);

            // ADMIN USER: Approved
            // MEMBERSHIP USER: Pending
            // ANONYMOUS USER: Pending
            this.ValidateRatingData(ratingData);
            try
            {
				// The site ID is read as text from the site variables; long.Parse throws
				// FormatException if that text is not a whole number.
				var siteId = long.Parse(Site.GetSiteVariables()["SiteId"].ToString());

				// Starts as Pending and becomes Approved only for a logged-in user whose
				// MemberShipUser value is not 1. Anonymous callers stay Pending, and any state the
				// caller supplied is overwritten.
				ratingData.RatingState = EkEnumeration.RatingState.Pending;
				if (!this.IsMembershipUser())
                {
                    ratingData.RatingState = EkEnumeration.RatingState.Approved;
                }
                return this.RatingDal.Add(ratingData, siteId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        
        public DataContracts.RatingData Update(DataContracts.RatingData ratingData)
        {
            Log.WriteStartMethod();
			this.ValidateDataObject(ratingData);
            this.ValidateRatingData(ratingData);
            try
            {
                // Unlike Add, Update rejects anonymous callers outright.
                if (RequestInformation.UserId == 0)
                {
                    throw new CmsException(GetMessage("com: user does not have permission"));
                }
				var siteId = long.Parse(Site.GetSiteVariables()["SiteId"].ToString());
				// Only membership users are forced back to Pending. Other users keep the state
				// supplied in ratingData, so they can set it directly.
				if (this.IsMembershipUser())
                {
                    ratingData.RatingState = EkEnumeration.RatingState.Pending;
                }
                this.RatingDal.Update(ratingData, siteId);
                // Strategies are notified only after the data layer update returns without
                // throwing.
                this.OnAfterUpdateRating(ratingData);
                return ratingData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Delete(long ratingId)
        {
            Log.WriteStartMethod();
            
            try
            {
                // Anonymous callers are rejected. The strategies run only after the data layer
                // delete succeeds.
                if (this.RequestInformation.UserId == 0)
                {
                    throw new CmsException(GetMessage("com: user does not have permission"));
                }
                RatingDal.Delete(ratingId);
                this.OnAfterDeleteRating(ratingId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public DataContracts.RatingData GetItem(long ratingId)
        {
            Log.WriteStartMethod();
            try
            {
                // Goes through GetList, so a membership user finds the rating only if it is
                // approved. Returns null when nothing matches.
                Jallavik.Cms.Community.RatingCriteria criteria = new Jallavik.Cms.Community.RatingCriteria();
                criteria.AddFilter(RatingProperty.Id, CriteriaFilterOperator.EqualTo, ratingId);
                List<DataContracts.RatingData> ratings = this.GetList(criteria);
                if (ratings.Count > 0)
                {
                    return ratings[0];
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<DataContracts.RatingData> GetList(Jallavik.Cms.Community.RatingCriteria criteria)
        {
            Log.WriteStartMethod();
            
            try
            {
                // Anonymous callers count as membership users here. The Approved filter is added
                // unless the criteria already holds a RatingState filter whose value equals
                // Approved. A filter for another state does not count, so Approved is still added
                // next to it, and the new filter stays on the caller's criteria object.
                if (this.IsMembershipUser())
                {
                    int filterStateCount = criteria.FindAllFieldFilters(RatingProperty.RatingState).FindAll(x => x.Value.Equals(EkEnumeration.RatingState.Approved)).Count;
                    if (filterStateCount == 0)
                    {
                        criteria.RequiredFilterGroup.AddFilter(RatingProperty.RatingState, CriteriaFilterOperator.EqualTo, EkEnumeration.RatingState.Approved);
                    }
                }
                return RatingDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
		}

		/// <summary>
		/// Explicit interface form; the ref criteria is passed on to GetList and never reassigned.
		/// </summary>
		List<DataContracts.RatingData> Jallavik.Cms.Community.IRatingManager.GetListRef(ref Jallavik.Cms.Community.RatingCriteria criteria)
		{
            return this.GetList(criteria);
        }
        
        public DataContracts.RatingStatisticData GetStatistics(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            Log.WriteStartMethod();
            try
            {
                // No permission check or state filter is applied before the data layer call.
                return RatingDal.GetStatistics(objectId, objectType);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate)
        {
            Log.WriteStartMethod();
            // Runs before the try block, so a permission failure throws before the dates are
            // checked.
            this.CheckLogin();
            
            try
            {
                this.ValidateDate(startDate, endDate);
                RatingDal.Purge(objectId, objectType, startDate, endDate);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate, EkEnumeration.RatingState ratingState)
        {
            Log.WriteStartMethod();
            this.CheckLogin();
            
            try
            {
                this.ValidateDate(startDate, endDate);
                // Same checks as the other overload, with ratingState also passed to the data
                // layer.
                RatingDal.Purge(objectId, objectType, startDate, endDate, ratingState);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        /// <summary>
        /// ObjectId and UserRating must both be non-zero, and UserRating must lie between 1 and 10.
        /// For example, 0 fails the first check, and 11 or -3 fail the second. The current content
        /// language must also be activated.
        /// </summary>
        private void ValidateRatingData(RatingData ratingdata)
        {
            if (ratingdata.ObjectId == 0 || ratingdata.UserRating == 0)
            {
                throw new Exception("Invalid rating data.");
            }
            if (ratingdata.UserRating < 0 || ratingdata.UserRating > 10)
            {
                throw new Exception("Invalid user rating: User rating should be 1 to 10.");
            }
            if (Site.GetLanguageDataById(RequestInformation.ContentLanguage).Activated == 0)
            {
                throw new Exception("Invalid/Inactive Language ID.");
            }
        }

        /// <summary>
        /// Throws only when the caller is neither an admin nor a LibraryAdministrator role member
        /// and also counts as a membership user. A logged-in user who is not a membership user
        /// passes without either role.
        /// </summary>
        private void CheckLogin()
        {
            if (!this.IsAdmin() &&
                !this.IsARoleMember(EkEnumeration.CmsRoleIds.LibraryAdministrator) &&
                this.IsMembershipUser())
            {
                throw new CmsException(this.GetMessage("com: user does not have permission"));
            }
        }

        /// <summary>
        /// Requires startDate to be no later than endDate, and endDate to be no later than the
        /// current UTC time. DateTime comparison ignores Kind, so a local endDate is compared as if
        /// it were UTC. Example: an endDate one hour after now throws, while equal start and end
        /// dates in the past pass.
        /// </summary>
        private void ValidateDate(DateTime startDate, DateTime endDate)
        {
            if ((startDate > endDate) || (endDate > DateTime.UtcNow))
            {
                throw new CmsException(this.GetMessage("com: specified date in the purge method is invalid"));
            }
        }

        /// <summary>
        /// A positive UserId with no active user row throws. Returns true for an anonymous caller
        /// (UserId 0), or when the active user's MemberShipUser field equals the boxed integer 1.
        /// For a logged-in caller the active user is looked up twice.
        /// </summary>
        private bool IsMembershipUser()
        {
            if (RequestInformation.UserId > 0 && User.GetActiveUserbyID(RequestInformation.UserId).Count == 0)
            {
                throw new Exception(MessageHelper.GetMessage("com: no user with id"));
            }
            return ((RequestInformation.UserId == 0) || (User.GetActiveUserbyID(RequestInformation.UserId)["MemberShipUser"].Equals(1)));
        }
    }
}

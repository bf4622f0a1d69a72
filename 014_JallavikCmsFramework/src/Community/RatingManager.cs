/*
 * Manages ratings through an IRatingManager service: add, update, delete, single lookup, criteria
 * listing, statistics for a rated object, and purging ratings for an object within a date range,
 * optionally for one rating state. The service is built lazily from RequestInformation and cached,
 * so one manager makes at most one factory call. Each method logs any exception through
 * EkException.LogException and rethrows it with throw;.
 */
namespace Jallavik.Cms.Framework.Community
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Community;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;

    public class RatingManager : CmsApi<RatingManager>
    {
        /// <summary>
        /// Cached service. It stays null until RatingService is first read.
        /// </summary>
        private IRatingManager _ratingService;
        
        public RatingManager() { }
        public RatingManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The first read creates the service with the RequestInformation of that moment. Later
        /// reads reuse it.
        /// </summary>
        protected IRatingManager RatingService
        {
            get
            {
                if(_ratingService == null)
                {
                    _ratingService = ObjectFactory.GetRatingManager(RequestInformation);
                }
                return _ratingService;
            }
        }

        public RatingData Add(RatingData ratingData)
        {
            try
            {
                // Returns the service's result rather than the argument, so use the returned
                // RatingData afterwards.
                return RatingService.Add(ratingData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public RatingData Update(RatingData ratingData)
        {
            try
            {
                return RatingService.Update(ratingData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long ratingId)
        {
            try
            {
                RatingService.Delete(ratingId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public RatingData GetItem(long ratingId)
        {
            try
            {
                return RatingService.GetItem(ratingId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<RatingData> GetList(RatingCriteria criteria)
        {
            try
            {
                return RatingService.GetList(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public RatingStatisticData GetStatistics(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                // A rated object is identified by objectId together with objectType. Both are
                // forwarded as a pair.
                return RatingService.GetStatistics(objectId, objectType);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, System.DateTime startDate, System.DateTime endDate)
        {
            try
            {
                // The dates are forwarded as given. This wrapper does not check that startDate
                // comes before endDate, and it does not adjust time zones.
                RatingService.Purge(objectId, objectType, startDate, endDate);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, System.DateTime startDate, System.DateTime endDate, EkEnumeration.RatingState ratingState)
        {
            try
            {
                // Adds a ratingState argument to the same purge. The compiler chooses this
                // overload by the five-argument call.
                RatingService.Purge(objectId, objectType, startDate, endDate, ratingState);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}

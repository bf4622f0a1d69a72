namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;
    /// <summary>
    /// Defines the RatingManager contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(RatingData))]
    [ServiceKnownType(typeof(RatingCriteria))]
    [ServiceKnownType(typeof(RatingProperty))]
    [ServiceKnownType(typeof(EkEnumeration.CMSObjectTypes))]
    [ServiceKnownType(typeof(EkEnumeration.RatingState))]
    public interface IRatingManager : ICmsObject
    {
        /// <summary>
        /// Adds a new item
        /// </summary>
        /// <param name="ratingData">The rating data</param>
        /// <returns>The newly created item</returns>
        [OperationContract(Action = "Add")]
        RatingData Add(RatingData ratingData);
        /// <summary>
        /// Updates an item
        /// </summary>
        /// <param name="ratingData">The rating data</param>
        /// <returns>The updated rating</returns>
        [OperationContract(Action = "Update")]
        RatingData Update(RatingData ratingData);
        /// <summary>
        /// Deletes an item
        /// </summary>
        /// <param name="ratingId">The ID of the item</param>
        [OperationContract(Action = "Delete")]
        void Delete(long ratingId);
        /// <summary>
        /// Retrieves an item
        /// </summary>
        /// <param name="ratingId">The ID of the item</param>
        [OperationContract(Action = "GetItem")]
        RatingData GetItem(long ratingId);
        /// <summary>
        /// Retrieves a list of items
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and paging</param>
        /// <returns>A list of ratings</returns>
        [OperationContract(Action = "GetList")]
        List<RatingData> GetList(RatingCriteria criteria);

        /// <summary>
        /// Retrieves a list of items
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and paging</param>
        /// <returns>A list of ratings</returns>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<RatingData> GetListRef(ref RatingCriteria criteria);

        /// <summary>
        /// Retrieves statistical data for the the given object
        /// </summary>
        /// <returns>Statistical data</returns>
        [OperationContract(Action = "GetStatistics")]
        RatingStatisticData GetStatistics(long objectId,EkEnumeration.CMSObjectTypes objectType);

        /// <summary>
        /// Delete all ratings for the given Object that occur within the date range provided.
        /// </summary>
        /// <param name="objectId">The id of the object purging the ratings.</param>
        /// <param name="objectType">The type of the object purging the ratings.</param>
        /// <param name="startDate">The starting date of the time frame in which to purge ratings.</param>
        /// <param name="endDate">The ending date of the time frame in which to purge ratings.</param>
        [OperationContract(Action = "Purge")]
        void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate);

        /// <summary>
        /// Delete all ratings for the given Object that occur within the date range provided.
        /// </summary>
        /// <param name="objectId">The id of the object purging the ratings.</param>
        /// <param name="objectType">The type of the object purging the ratings.</param>
        /// <param name="startDate">The starting date of the time frame in which to purge ratings.</param>
        /// <param name="endDate">The ending date of the time frame in which to purge ratings.</param>
        /// <param name="ratingState">State of the rating</param>
        [OperationContract(Action = "PurgeRatingByState", Name = "PurgeRatingByState")]
        void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate,EkEnumeration.RatingState ratingState);
    }
}

namespace Jallavik.Cms.Content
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
    [ServiceKnownType(typeof(ContentRatingData))]
    [ServiceKnownType(typeof(ContentRatingCriteria))]
    public interface IContentRatingManager : ICmsObject
    {
        /// <summary>
        /// Adds a new item
        /// </summary>
        /// <param name="contentRating">The rating data</param>
        /// <returns>The newly created item</returns>
        [OperationContract(Action = "Add")]
        ContentRatingData Add(ContentRatingData contentRating);

        /// <summary>
        /// Updates an item
        /// </summary>
        /// <param name="contentRating">The rating data</param>
        /// <returns>The updated rating</returns>
        [OperationContract(Action = "Update")]
        ContentRatingData Update(ContentRatingData contentRating);

        /// <summary>
        /// Deletes an item
        /// </summary>
        /// <param name="contentRatingId">The ID of the item</param>
        [OperationContract(Action = "Delete")]
        void Delete(long contentRatingId);

        /// <summary>
        /// Retrieves an item
        /// </summary>
        /// <param name="contentRatingId">The ID of the item</param>
        [OperationContract(Action = "GetItem")]
        ContentRatingData GetItem(long contentRatingId);

        /// <summary>
        /// Retrieves a list of items
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetList")]
        List<ContentRatingData> GetList(ContentRatingCriteria criteria);

        /// <summary>
        /// Retrieves a list of items
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<ContentRatingData> GetListRef(ref ContentRatingCriteria criteria);

        /// <summary>
        /// Delete all ratings for the given Content that occur within the date range provided.
        /// </summary>
        /// <param name="contentId">The id of the content purging the ratings.</param>
        /// <param name="startDate">The starting date of the time frame in which to purge ratings.</param>
        /// <param name="endDate">The ending date of the time frame in which to purge ratings.</param>
        [OperationContract(Action = "Purge")]
        void Purge(long contentId, DateTime startDate, DateTime endDate);
    }
}

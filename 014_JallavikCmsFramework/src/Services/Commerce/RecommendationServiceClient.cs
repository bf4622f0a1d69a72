namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of cross-sell and up-sell.
    /// </summary>
    public class RecommendationServiceClient : ServiceClient<IRecommendationManager>, IRecommendationManager
    {
        /// <summary>
        /// Initializes a new instance of the RecommendationService service, which in turn initializes the RecommendationServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public RecommendationServiceClient() : base("Commerce/RecommendationService.svc") { }

        /// <summary>
        /// Initializes a new instance of the RecommendationService service, which in turn initializes the RecommendationServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public RecommendationServiceClient(string authenticationToken) : base("Commerce/RecommendationService.svc", authenticationToken) { }

        /// <summary>
        /// Update cross sell.
        /// </summary>
        /// <param name="entryId">Entry Id.</param>
        /// <param name="recommendations">Recommendation.</param>
        public void UpdateCrossSell(long entryId, IEnumerable<RecommendationItemData> recommendations)
        {
            try
            {
                // The recommendations sequence is handed to the proxy as it is; a lazy sequence is
                // enumerated when the call is serialized, not before.
                ServiceInstance.UpdateCrossSell(entryId, recommendations);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update Up sell.
        /// </summary>
        /// <param name="entryId">Entry Id.</param>
        /// <param name="recommendations">Recommendation.</param>
        public void UpdateUpSell(long entryId, IEnumerable<RecommendationItemData> recommendations)
        {
            try
            {
                // Up-sell takes the same shape of input as cross-sell, but it goes to its own
                // remote operation.
                ServiceInstance.UpdateUpSell(entryId, recommendations);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Remove a specific recommendation.
        /// </summary>
        /// <param name="recommendationId">Recommendation Id.</param>
        public void Delete(long recommendationId)
        {
            try
            {
                ServiceInstance.Delete(recommendationId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Remove a specific cross-sell or up-sell based on entry Id.
        /// </summary>
        /// <param name="entryId">Entry Id.</param>
        public void DeleteByEntry(long entryId)
        {
            try
            {
                // This removes by entry Id rather than by recommendation Id; any selection by type
                // is up to the service.
                ServiceInstance.DeleteByEntry(entryId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return RecommendationItemData.
        /// </summary>
        /// <param name="recommendationId">Recommendation Id.</param>
        /// <returns>RecommendationItemData.</returns>
        public RecommendationItemData GetItem(long recommendationId)
        {
            try
            {
                return ServiceInstance.GetItem(recommendationId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of recommendation.
        /// </summary>
        /// <param name="entryId">Entry Id.</param>
        /// <param name="entryLanguage">Entry language.</param>
        /// <param name="type">Type.</param>
        /// <returns>List of RecommendationItemData.</returns>
        public List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type)
        {
            try
            {
                // All three filters are sent to the service, and the connection is closed once the
                // list is back.
                return ServiceInstance.GetList(entryId, entryLanguage, type);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the base so the token and access information reach the service on
            // every call.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}

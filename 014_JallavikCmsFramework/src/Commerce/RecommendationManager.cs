using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Namespace = Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// Implementation of methods for managing product recommendations
    /// </summary>
    public class RecommendationManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.RecommendationManager>
    {
        /// <summary>
        /// The field is filled the first time RecommendationService is read and is reused after
        /// that.
        /// </summary>
        private Jallavik.Cms.Commerce.IRecommendationManager _recommendationservice = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public RecommendationManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public RecommendationManager(Jallavik.Cms.Framework.ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The underlying <see cref="Jallavik.Cms.Commerce.IRecommendationManager"/> instance used by this manager.
        /// </summary>
        protected Jallavik.Cms.Commerce.IRecommendationManager RecommendationService
        {
            get
            {
                // Two threads that reach this check at the same moment on one instance may each
                // create a service, because nothing locks it.
                if (_recommendationservice == null)
                {
                    // The service is tied to this manager's request information, so it works under
                    // that request's user and site.
                    _recommendationservice = ObjectFactory.GetRecommendationManager(this.RequestInformation);
                }
                return _recommendationservice;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified cross-sell product recommendations for the product identified by entryId.
        /// <para>Jallavik.Cms.Commerce.IRecommendationManager.UpdateCrossSell() </para>
        /// </summary>
        /// <param name="entryId">An integer that identifies a product.</param>
        /// <param name="recommendations">An <see cref="System.Collections.Generic.IEnumerable<T>"/> of cross-sell product recommendations.</param>
        public void UpdateCrossSell(long entryId, IEnumerable<RecommendationItemData> recommendations)
        {
            try
            {
                // Cross-sell and up-sell are stored through separate service methods; a list given
                // here has no effect on the up-sell recommendations.
                RecommendationService.UpdateCrossSell(entryId, recommendations);
            }
            catch (Exception ex)
            {
                // The failure is logged and then rethrown unchanged, so the caller still gets the
                // original exception and its stack trace.
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified up-sell product recommendations for the product identified by entryId.
        /// <para>Jallavik.Cms.Commerce.IRecommendationManager.UpdateUpSell() </para>
        /// </summary>
        /// <param name="entryId">An integer that identifies a product.</param>
        /// <param name="recommendations">An <see cref="System.Collections.Generic.IEnumerable<T>"/> of up-sell product recommendations.</param>
        public void UpdateUpSell(long entryId, IEnumerable<RecommendationItemData> recommendations)
        {
            try
            {
                // The recommendations are passed through as given; no check for null, for empty
                // lists or for duplicates is made before the call.
                RecommendationService.UpdateUpSell(entryId, recommendations);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete a specific recommendation.
        /// <para>Jallavik.Cms.Commerce.IRecommendationManager.Delete() </para>
        /// </summary>
        /// <param name="recommendationId">An integer that identifies a specific recommendation.</param>
        public void Delete(long recommendationId)
        {
            try
            {
                // This removes a single recommendation by its own identifier; to remove all the
                // recommendations of a product, use DeleteByEntry.
                RecommendationService.Delete(recommendationId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete recommendations for a specific product.
        /// <para>Jallavik.Cms.Commerce.IRecommendationManager.DeleteByEntry() </para>
        /// </summary>
        /// <param name="entryId">An integer that identifies a specific product.</param>
        public void DeleteByEntry(long entryId)
        {
            try
            {
                // Both kinds of recommendation are removed here, since this wrapper passes no
                // recommendation type to the service.
                RecommendationService.DeleteByEntry(entryId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the product recommendation identified by recommendationId.
        /// <para>Jallavik.Cms.Commerce.IRecommendationManager.GetItem() </para>
        /// </summary>
        /// <param name="recommendationId">An integer that identifies a product rescommendation.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.RecommendationItemData"/> object that represents the specified recommendation.</returns>
        public RecommendationItemData GetItem(long recommendationId)
        {
            try
            {
                return RecommendationService.GetItem(recommendationId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve all product recommendations of a specified type for a product.
        /// <para>Jallavik.Cms.Commerce.IRecommendationManager.GetList() </para>
        /// </summary>
        /// <param name="entryId">An integer that identifies a product.</param>
        /// <param name="entryLanguage">An integer that identifies the product's language.</param>
        /// <param name="type">A <see cref="Jallavik.Cms.Common.EkEnumeration.RecommendationType"/> that identifies the product's recommendation type.</param>
        /// <remarks>
        ///  <para>Valid values for RecommendationType include: <see cref="Jallavik.Cms.Common.EkEnumeration.RecommendationType.CrossSell"/> or <see cref="Jallavik.Cms.Common.EkEnumeration.RecommendationType.Upsell"/>.</para>
        /// </remarks>
        /// <returns>An <see cref="System.Collections.Generic.List<T>"/> of <see cref="Jallavik.Cms.Commerce.RecommendationItemData"/> objects that contains the product recommendations.</returns>
        public List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type)
        {
            try
            {
                // The language is sent as a long value to the service; the type is expected to be
                // cross-sell or up-sell, as the remarks above say.
                return RecommendationService.GetList(entryId, entryLanguage, type);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}

/*
 * Manages cross-sell and up-sell recommendations for catalog entries through two data-access
 * objects, each created lazily from RequestInformation. Add and Update first look up the group id
 * with GetGroupId; Add then writes through RecommendationDal, and Update writes through
 * CatalogDal. Reads go through RecommendationDal, and deletes go through CatalogDal.
 * UpdateCrossSell and UpdateUpSell rebuild a whole group: they create the group if it is missing,
 * add or update each item, and then pass the entry ids they wrote to
 * CatalogDal.RemoveEntryGroupItems. RequestInformation must be set before any data call, or the
 * data-access properties throw.
 */
using System;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;


namespace Jallavik.Cms.Commerce
{
    using System.Collections.Generic;

	/// <summary>
	/// Stores information about a single recommendation.
	/// </summary>
    [Serializable]
	public class Recommendation:CommerceBaseObject, IRecommendation, IRecommendationManager
    {
		#region Member
        /// <summary>
        /// Created on first access of RecommendationDal and reused for the life of this object,
        /// unless replaced through the property setter.
        /// </summary>
        private RecommendationDal _recommendationDalInstance = null;
        private CatalogDal _catalogDalDalInstance = null;

        #endregion


		#region Constructors

        public Recommendation(): base() { }
        public Recommendation(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion


		#region Properties

        /// <summary>
        /// Only forwards to the base. Changing the value does not rebuild data-access objects
        /// already cached, so they keep the request information they were built with.
        /// </summary>
        public override EkRequestInformation RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }
            set
            {
                base.RequestInformation = value;
            }
        }

        /// <summary>
        /// RequestInformation is checked before the cache, so even an instance assigned through the
        /// setter throws InvalidOperationException while RequestInformation is null.
        /// </summary>
        protected RecommendationDal RecommendationDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_recommendationDalInstance == null)
                {
                    _recommendationDalInstance = new RecommendationDal(RequestInformation);
                }

                return _recommendationDalInstance;
            }
            set
            {
                _recommendationDalInstance = value;
            }
        }

        /// <summary>
        /// Same lazy pattern and null check as RecommendationDal, with its own cached instance.
        /// </summary>
        protected CatalogDal CatalogDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_catalogDalDalInstance == null)
                {
                    _catalogDalDalInstance = new CatalogDal(RequestInformation);
                }

                return _catalogDalDalInstance;
            }
            set
            {
                _catalogDalDalInstance = value;
            }
        }

        #endregion

		#region Public Methods

        ///	<summary>
        ///	Adds a recommendation.
        ///	</summary>
        ///	<param name="recommendation">Recommendation object to add. You should populate the properties.</param>
        ///	<remarks>
        ///     This method will determine if a Cross-sell or Up-sell group should be associated with the recommendation.
        /// </remarks>
        public void Add(RecommendationItemData recommendation)
        {
            try
            {
                // Add never creates a missing group, unlike UpdateCrossSell and UpdateUpSell. If
                // the entry has no group of this type, GroupId is set to whatever GetGroupId
                // returns, for example 0 for an unmatched type.
                recommendation.GroupId = GetGroupId(recommendation.EntryId, recommendation.Type);
                RecommendationDal.AddRecommendation(recommendation);
            }
            catch (Exception ex)
            {
                // A bare throw rethrows after logging and keeps the original stack trace; every
                // method using this catch block behaves the same way.
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        ///	<summary>
        ///	Updates a recommendation.
        ///	</summary>
        ///	<param name="recommendation">Recommendation object to update. You should populate the properties.</param>
        ///	<remarks>
        ///     This method will determine if a Cross-sell or Up-sell group should be associated with the recommendation.
        /// </remarks>
        public void Update(RecommendationItemData recommendation)
        {
            try
            {
                recommendation.GroupId = GetGroupId(recommendation.EntryId, recommendation.Type);
                // Updates go through CatalogDal as an entry-group item, while Add goes through
                // RecommendationDal.
                CatalogDal.UpdateEntryGroupItem(recommendation);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }
        
        ///	<summary>
        ///	Deletes a single recommendation by recommendation Id.
        ///	</summary>
        ///	<param name="recommendationId">Recommendation Id</param>
        public void Delete(long recommendationId)
        {
            try
            {
                // Removes one item by its own id. DeleteByEntry removes by catalog entry id
                // instead.
                CatalogDal.DeleteEntryGroupItemById(recommendationId);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        ///	<summary>
        ///	Deletes a catalog entry's recommendations
        ///	</summary>
        ///	<param name="entryId">Catalog Entry Id</param>
        public void DeleteByEntry(long entryId)
        {
            try
            {
                CatalogDal.DeleteEntryGroupItemByEntry(entryId);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }
        
        ///	<summary>
        ///	Retrieves the data about the specified recommendation.
        ///	</summary>
        ///	<param name="recommendationId">Recommendation ID.</param>
        ///	<returns>
        ///	Recommendation object containing the recommendation data.
        ///	</returns>
        public RecommendationItemData GetItem(long recommendationId)
        {
            try
            {
                return RecommendationDal.GetRecommendationById(recommendationId);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        public List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type)
        {
            // Takes the currency from the request's commerce settings and delegates to the
            // currency overload.
            return GetList(entryId, entryLanguage, type, RequestInformation.CommerceSettings.CurrencyId);
        }

        public List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type, ref PagingInfo paging)
        {
            // Unlike the other overloads, this passes the RecommendationType untranslated to the
            // data layer, does not log failures, and lets the data layer update paging by
            // reference.
            return RecommendationDal.GetList(entryId, entryLanguage, type, RequestInformation.CommerceSettings.CurrencyId, ref paging);
        }
        
        public List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type, long currencyId)
        {
            try
            {
                // The enum is converted to the entry-group type integer that the data layer
                // expects.
                return RecommendationDal.GetRecommendationsByEntry(entryId, entryLanguage, TranslateRecommendationType(type), currencyId);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                throw;
            }
        }

        public void UpdateCrossSell(long entryId, IEnumerable<RecommendationItemData> recommendations)
        {
            var updatedEntries = new List<long>();
            
            // An id of 0 means the entry has no cross-sell group yet.
            long groupId = RecommendationDal.GetCrossSellGroup(entryId).Id;

            if (groupId == 0)
            {
                // The new group is named "CrossSell" and tied to the entry. The id assigned on
                // save replaces the 0.
                var cs = new EntryGroupData(0, "CrossSell", "", entryId, EkEnumeration.EntryGroupType.CrossSell);
                groupId = CatalogDal.AddEntryGroup(cs).Id;
            }

            //item.Id will be 0 for adding and > 0 for updating.
            foreach (var item in recommendations)
            {
                // Only the first item per EntryId is written. For items with entries 5, 7, 5, only
                // two writes happen, and updatedEntries ends as [5, 7].
                if (updatedEntries.Contains(item.EntryId))
                    continue;

                item.GroupId = groupId;

                // An Id of 0 means the item is new, so it is inserted; any other Id updates the
                // existing row.
                if (item.Id == 0)
                    RecommendationDal.AddRecommendation(item);
                else
                    RecommendationDal.UpdateRecommendation(item);

                updatedEntries.Add(item.EntryId);
            }

            // Runs after all writes, using the group id and the list of entry ids processed above.
            // If recommendations is empty, that list is empty.
            CatalogDal.RemoveEntryGroupItems(groupId, updatedEntries, false);
        }

        /// <summary>
        /// Mirrors UpdateCrossSell for the up-sell group, including the duplicate-entry skip and
        /// the final RemoveEntryGroupItems call.
        /// </summary>
        public void UpdateUpSell(long entryId, IEnumerable<RecommendationItemData> recommendations)
        {
            var updatedEntries = new List<long>();

            long groupId = RecommendationDal.GetUpSellGroup(entryId).Id;

            if (groupId == 0)
            {
                var group = new EntryGroupData(0, "UpSell", "", entryId, EkEnumeration.EntryGroupType.UpSell);
                groupId = CatalogDal.AddEntryGroup(group).Id;
            }

            //item.Id will be 0 for adding and > 0 for updating.
            foreach (var item in recommendations)
            {
                if (updatedEntries.Contains(item.EntryId))
                    continue;

                item.GroupId = groupId;

                if (item.Id == 0)
                    RecommendationDal.AddRecommendation(item);
                else
                    RecommendationDal.UpdateRecommendation(item);

                updatedEntries.Add(item.EntryId);
            }

            CatalogDal.RemoveEntryGroupItems(groupId, updatedEntries, false);
        }

        /// <summary>
        /// Returns 0 for any type other than CrossSell or Upsell. For those two types, it returns
        /// the Id of the group the data layer reports, which is 0 when none exists.
        /// </summary>
        public long GetGroupId(long entryId, EkEnumeration.RecommendationType groupType)
        {
            long groupId = 0;

            switch (groupType)
            {
                case EkEnumeration.RecommendationType.CrossSell:
                    groupId = RecommendationDal.GetCrossSellGroup(entryId).Id;
                    break;
                case EkEnumeration.RecommendationType.Upsell:
                    groupId = RecommendationDal.GetUpSellGroup(entryId).Id;
                    break;
            }

            return groupId;
        }

        /// <summary>
        /// Every type except Upsell maps to the cross-sell group type. GetHashCode on an int-backed
        /// enum returns its underlying numeric value.
        /// </summary>
        private int TranslateRecommendationType(EkEnumeration.RecommendationType type)
        {
            //Assume cross-sell as default
            int returnValue = EkEnumeration.EntryGroupType.CrossSell.GetHashCode();

            if (type == EkEnumeration.RecommendationType.Upsell)
                returnValue = EkEnumeration.EntryGroupType.UpSell.GetHashCode();

            return returnValue;
        }

        #endregion

	}
}

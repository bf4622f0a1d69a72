using System.Collections.Generic;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a custom pricing for catalog entries
    /// </summary>
    public interface IPricebook : ICmsObject
    {
        /// <summary>
        /// Inserts a new price book row
        /// </summary>
        /// <param name="pricebookData"></param>
        /// <returns></returns>
        PricebookData Add(PricebookData pricebookData);

        /// <summary>
        /// Deletes a pricebook by marking it as deleted
        /// </summary>
        /// <param name="pricebookId"></param>
        void Delete(long pricebookId);

        /// <summary>
        /// Updates a pricebook row
        /// </summary>
        /// <param name="pricebookData"></param>
        /// <returns></returns>
        PricebookData UpDate(PricebookData pricebookData);

        /// <summary>
        /// Returns a price book
        /// </summary> 
        /// <param name="pricebookId"></param>
        /// <returns></returns>
        PricebookData GetPricebook(long pricebookId);

        /// <summary>
        /// Returns a filtered list of pricebooks
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<PricebookData> GetList(Criteria<PricebookProperty> criteria);

        /// <summary>
        /// Whether a price book is enabled or not
        /// </summary>
        /// <param name="pricebookId"></param>
        /// <returns></returns>
        bool IsEnabled(long pricebookId);

        /// <summary>
        /// Determines if a custom price exist for a given user
        /// </summary>
        /// <param name="entryId"></param>
        /// <returns></returns>
        bool IsApplicabletoCurrentUser(long entryId, long currencyid);

        /// <summary>
        /// Gets the current user's custom priced for the entry
        /// </summary>
        /// <param name="entryid"></param>
        /// <param name="currencyid"></param>
        /// <returns></returns>
        decimal GetCurrentUserPricebookPrice(long entryid, long currencyid);
    }

} // End Namespace

using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Inetrface for the TaxonomyItem Business Logic Layer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaxonomyItemData))]
    [ServiceKnownType(typeof(TaxonomyItemCriteria))]
    [ServiceKnownType(typeof(TaxonomyItemProperty))]
    [ServiceKnownType(typeof(Collection))]
    [ServiceKnownType(typeof(Common.EkEnumeration.TaxonomyItemType))]
    public interface ITaxonomyItemManager : ICmsObject
    {
        #region CURD operation

        /// <summary>
        /// This method adds a new taxonomy item
        /// </summary>
        /// <param name="taxonomyItemData">Instance of TaxonomyItemData containing TaxonomyItem data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>An TaxonomyItemData that represents the taxonomy item that was added including the taxonomyItemId</returns>
        [OperationContract(Action = "Add")]
        TaxonomyItemData Add(TaxonomyItemData taxonomyItemData);

        /// <summary>
        /// This method updates a taxonomy item
        /// </summary>
        /// <param name="taxonomyItemData">The TaxonomyItemData.</param>
        [OperationContract(Action="Update")]
        TaxonomyItemData Update(TaxonomyItemData taxonomyItemData);

        /// <summary>
        /// This method deletes a taxonomy item from the system
        /// </summary>
        /// <param name="taxonomyId">The taxonomy id of TaxonomyItemData object.</param>
        /// <param name="taxonomyItemId">The taxonomy item id of TaxonomyItemData object.</param>
        /// <param name="type">The type of TaxonomyItemData object.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long taxonomyId, long taxonomyItemId, Common.EkEnumeration.TaxonomyItemType type);

        #endregion

        #region Retrieve TaxonomyItemData Objects

        /// <summary>
        /// This method retrieves a list of taxonomy item
        /// </summary>
        /// <param name="criteria">Criteria object</param>
        /// <returns>A list of taxonomy items that exist for the criteria specified. Paging is handled within the criteria object.</returns>
        [OperationContract(Action = "GetList")]
        List<TaxonomyItemData> GetList(TaxonomyItemCriteria criteria);

        /// <summary>
        /// This method returns a list of language dependant taxonomies (criteria.Language must be set).  This does not include 
        /// Taxonomy of the type Assests, Forms or Blogs.
        /// </summary>
        /// <param name="criteria">Items to return</param>
        /// <returns>A list of taxonomy items matched the criteria</returns>
        [OperationContract(Action = "GetListInternal" , Name="GetListInternal")]
        List<TaxonomyItemData> GetListRef(ref TaxonomyItemCriteria criteria);

        #endregion

        /// <summary>
        /// Reorders the Taxonomy Items
        /// </summary>
        [OperationContract(Action="Reorder the Taxonomy Items")]
        void Reorder(long taxonomyId, long itemId, int position, Common.EkEnumeration.TaxonomyReorderItemType itemType, bool forAllLanguages = false);
    }
}

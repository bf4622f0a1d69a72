using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Organization
{
    using Common;

    /// <summary>
    /// The Collection manager contract.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ContentCollectionData))]
    [ServiceKnownType(typeof(CollectionCriteria))]
    [ServiceKnownType(typeof(ContentCollectionProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    public interface ICollectionManager : ICmsObject
    {
        /// <summary>
        /// This method adds a new content collection
        /// </summary>
        /// <param name="contentCollectionData">Instance of ContentCollectionData containing Collection data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>An ContentCollectionData that represents the Collection that was added including the Id</returns>
        [OperationContract(Action = "Add")]
        ContentCollectionData Add(ContentCollectionData contentCollectionData);


        /// <summary>
        /// This method updates a content collection.
        /// </summary>
        /// <param name="contentCollectionData">The CollectionData.</param>
        [OperationContract(Action = "Update")]
        ContentCollectionData Update(ContentCollectionData contentCollectionData);

        /// <summary>
        /// This method deletes an Collection from the system
        /// </summary>
        /// <param name="id">The Id of a ContentCollectionData object that needs to be delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// This method retrieves an Collection from the database
        /// </summary>
        /// <param name="id">The Id of the Collection to Get</param>
        /// <returns>An ContentCollectionData object that represents the Collection to find</returns>
        [OperationContract(Action = "GetItem")]
        ContentCollectionData GetItem(long id);

        /// <summary>
        /// Gets the list of Collection objects.
        /// </summary>
        /// <param name="criteria">The order by criteria.</param>
        /// <returns>A list of Collections.</returns>
        [OperationContract(Action = "GetList")]
        List<ContentCollectionData> GetList(CollectionCriteria criteria);

        /// <summary>
        /// Gets the Collection given the parameters provided in the Criteria&lt;T&gt; object
        /// </summary>
        /// <param name="criteria">Criteria containing all the information you want to process for Collections</param>
        /// <returns>A list of all Collections matching the Criteria specified - the paging is handled with the criteria object</returns>
        [OperationContract(Action = "GetListInternal" , Name="GetListInternal")]
        List<ContentCollectionData> GetListRef(ref CollectionCriteria criteria);

        /// <summary>
        /// Adds the content.
        /// </summary>
        /// <param name="collectionId">The collection id.</param>
        /// <param name="contentId">The content id.</param>
        [OperationContract(Action = "AddContent")]
        void AddContent(long collectionId, long contentId);

        /// <summary>
        /// Deletes the content.
        /// </summary>
        /// <param name="collectionId">The collection id.</param>
        /// <param name="contentId">The content id.</param>
        [OperationContract(Action = "DeleteContent")]
        void DeleteContent(long collectionId, long contentId);

        /// <summary>
        /// Updates the order of the Collection items.
        /// </summary>
        /// <param name="collectionId">The id of the collection to reorder.</param>
        /// <param name="contentIdlist">An enumerable collection of content ids, in the order they should appear in the collection.</param>
        [OperationContract(Action = "UpdateItemOrder")]
        void UpdateItemOrder(long collectionId, IEnumerable<long> contentIdlist);
    }
}

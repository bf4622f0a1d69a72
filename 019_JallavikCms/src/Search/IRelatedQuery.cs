namespace Jallavik.Cms.Search
{
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Interface declaration for the query propostion service
    /// </summary>
    [ServiceContract]
    public interface IRelatedQuery
    {
        /// <summary>
        /// Get query suggestions based on parameters
        /// </summary>
        /// <param name="language">search language</param>
        /// <param name="page">Page number to return</param>
        /// <param name="size">Size of each page</param>
        /// <param name="total">Will return it as an output parameter the number of items on the site (for paging)</param>
        /// <returns>List of RelatedQuery items</returns>
        [OperationContract(Action = "GetList")]
        List<RelatedQuery> GetList(string language, int page, int size, out int total);

        /// <summary>
        /// Gets the related query with the given id.
        /// </summary>
        [OperationContract(Action = "GetItem")]
        RelatedQuery GetItem(string id);

        /// <summary>
        /// Saves changes to one related query. The list overload has its own Action and Name, so
        /// both can be exposed on one WCF service.
        /// </summary>
        [OperationContract(Action = "Update")]
        void Update(RelatedQuery data);

        /// <summary>
        /// Saves changes to several related queries at once.
        /// </summary>
        [OperationContract(Action = "UpdateList", Name = "UpdateList")]
        void Update(List<RelatedQuery> data);

        /// <summary>
        /// Adds a related query and returns it as stored.
        /// </summary>
        [OperationContract(Action = "Add")]
        RelatedQuery Add(RelatedQuery data);

        /// <summary>
        /// Adds several related queries and returns them as stored.
        /// </summary>
        [OperationContract(Action = "AddList", Name = "AddList")]
        List<RelatedQuery> Add(List<RelatedQuery> data);

        /// <summary>
        /// Deletes the related query with the given id.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(string id);

        /// <summary>
        /// Returns true when an entry matching the given data already exists.
        /// </summary>
        [OperationContract(Action = "VerifyDuplicate")]
        bool VerifyDuplicate(RelatedQuery data);

        /// <summary>
        /// Returns the related queries that belong to the given query text.
        /// </summary>
        [OperationContract(Action = "GetByQuery")]
        List<RelatedQuery> GetByQuery(string query);
    }
}

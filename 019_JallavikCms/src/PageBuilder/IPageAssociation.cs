namespace Jallavik.Cms.PageBuilder
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using System.ServiceModel;

    /// <summary>
    /// Interface defining the Page Association Manager
    /// </summary>
    [ServiceContract]
    public interface IPageAssociation : ICmsObject
    {
        /// <summary>
        /// Updates the Page Association
        /// </summary>
        /// <param name="pageId">ID of the Page to be associated</param>
        /// <param name="pageLanguage">The language of the associated Page</param>
        /// <param name="objects">The objects associated to the page to be saved</param>
        [OperationContract(Action = "Update")]
        void Update(long pageId, int pageLanguage, List<ObjectData> objects);

        /// <summary>
        /// Gets a list of Page Associations based on the given criteria
        /// </summary>
        /// <param name="criteria">The associated criteria for filtering the data.</param>
        /// <returns>A list of Page Associations</returns>
        [OperationContract(Action = "GetList")]
        List<PageAssociationData> GetList(Criteria<PageAssociationProperty> criteria);

        /// <summary>
        /// Gets a list of Page Associations based on the given criteria, returning the updated criteria
        /// </summary>
        /// <param name="criteria">The associated criteria for filtering the data.</param>
        /// <returns>A list of Page Associations</returns>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<PageAssociationData> GetListRef(ref Criteria<PageAssociationProperty> criteria);

        /// <summary>
        /// Removes the given Page Association
        /// </summary>
        /// <param name="pageId">ID of the Page to be removed</param>
        /// <param name="pageLanguage">The language ofthe associated Page to be removed</param>
        [OperationContract(Action = "Delete")]
        void Delete(long pageId, int pageLanguage);
    }
}

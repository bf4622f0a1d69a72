using Jallavik.Cms.Content.Targeting;

namespace Jallavik.Cms.Interfaces.PageBuilder.TargetedContent
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using System.ServiceModel;

    /// <summary>
    /// Interface defining the Targeted Content Manager
    /// </summary>
    [ServiceContract]
    public interface ITargetedContent : ICmsObject
    {
        /// <summary>
        /// Adds the Targeted Content for a given Page.
        /// </summary>
        /// <param name="targetedContentData">The Targeted Content Data</param>
        [OperationContract(Action = "Add")]
        void Add(TargetedContentData targetedContentData);

        /// <summary>
        /// Updates the Targeted Content
        /// </summary>
        /// <param name="targetedContentData">The Targeted Content Data</param>
        [OperationContract(Action = "Update")]
        void Update(TargetedContentData targetedContentData);

        /// <summary>
        /// Removes the given Targeted Content
        /// </summary>
        /// <param name="id">The ID of the Targeted Content</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets the given item from the given ID
        /// </summary>
        /// <param name="id">Requested ID of the Targeted Content</param>
        /// <returns>The Targeted Content Data for the requested id</returns>
        [OperationContract(Action = "GetItem")]
        TargetedContentData GetItem(long id);

        /// <summary>
        /// Gets a list of Targeted Content based on the given criteria
        /// </summary>
        /// <param name="criteria">The associated criteria for filtering the data.</param>
        /// <returns>A list of Targeted Content</returns>
        [OperationContract(Action = "GetList")]
        List<TargetedContentData> GetList(Criteria<TargetedContentProperty> criteria);
    }
}

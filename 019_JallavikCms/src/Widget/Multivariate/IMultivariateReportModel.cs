using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Widget.Multivariate
{
    /// <summary>
    /// IMultivariateReportModel Contract for web services.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface IMultivariateReportModel
    {
        /// <summary>
        /// Creates a multivariate test report.
        /// </summary>
        /// <param name="pageId">The id of the target page the report is associated with.</param>
        /// <param name="variantGuid">The variant this report is associated with.</param>
        /// <param name="hits">The number of unique views this report has when it is created.</param>
        /// <param name="conversions">The number of certain actions that have occurred when the report is created.</param>
        /// <returns>A multivariate test report that is associated wiht the supplied target page.</returns>
        [OperationContract]
        MultivariateReportData Create(long pageId, Guid variantGuid, int hits, int conversions);

        /// <summary>
        /// Update a multivariatetest report.
        /// </summary>
        /// <param name="id">The id of the report.</param>
        /// <param name="pageId">The id of the page where the report is associated with.</param>
        /// <param name="variantGuid">The variant correlating to the report.</param>
        /// <param name="hits">The new number of views the report has.</param>
        /// <param name="conversions">The new number of conversions the report has.</param>
        /// <param name="disabled">Whether the report is disabled.</param>
        /// <returns>A new report if it doesn't exist, or the updated.</returns>
        [OperationContract]
        MultivariateReportData Update(long id, long pageId, Guid variantGuid, int hits, int conversions, bool disabled);

        /// <summary>
        /// Gets a multivariate test report by it's id.
        /// </summary>
        /// <param name="id">The report id to look up.</param>
        /// <returns>A multivariate test report or null if it does not exist.</returns>
        [OperationContract]
        MultivariateReportData FindByID(long id);

        /// <summary>
        /// Gets a list of multivariate test reports by the page id.
        /// </summary>
        /// <param name="pageId">The page id to look up reports by.</param>
        /// <returns>A list of test reports for the given a page id.</returns>
        [OperationContract]
        List<MultivariateReportData> FindByPageID(long pageId);

        /// <summary>
        /// Gets a multivariate test report by its combinationGuid.
        /// </summary>
        /// <param name="combinationGuid">The id to look up the test report.</param>
        /// <returns>A default report where the combinationGuid is parsed by the guid supplied.</returns>
        [OperationContract]
        MultivariateReportData FindByCombinationGuid(Guid combinationGuid);

        /// <summary>
        /// Find all in persistence.
        /// </summary>
        /// <returns>All report data</returns>
        [OperationContract]
        List<MultivariateReportData> FindAll();

        /// <summary>
        /// Increments the view count for the specified report.
        /// </summary>
        /// <param name="pageId">The id of the defining target report.</param>
        /// <param name="variantGuid">The id of the combination to increment.</param>
        [OperationContract]
        void IncrementHits(long pageId, Guid variantGuid);

        /// <summary>
        /// Increments the conversion for a given page for a combination.
        /// </summary>
        /// <param name="pageId">The id of the defining target report.</param>
        /// <param name="variantGuid">The id of the combination to increment.</param>
        [OperationContract]
        void IncrementConversions(long pageId, Guid variantGuid);

        /// <summary>
        /// Adds a number of hits and conversions to the matching report.
        /// </summary>
        /// <param name="pageId">The id of the defining target report.</param>
        /// <param name="variantGuid">The guid of the combination count.</param>
        /// <param name="hits">The number of hits to add.</param>
        /// <param name="conversions">The number of conversions to add.</param>
        [OperationContract]
        void AddHits(long pageId, Guid variantGuid, int hits, int conversions);

        /// <summary>
        /// Removes a combination report.
        /// </summary>
        /// <param name="id">The report id to remove.</param>
        [OperationContract]
        void Remove(long id);

        /// <summary>
        /// Removes all matching combination reports for the supplied page id.
        /// </summary>
        /// <param name="pageID">The page id correlating to reports.</param>
        [OperationContract]
        void RemoveByPageID(long pageID);

        /// <summary>
        /// Checks to see if RM is Multivariate Admin.
        /// </summary>
        /// <returns>True is the current context is RM and Multivariate</returns>
        [OperationContract]
        bool IsMultivariateAdmin();
    }
}

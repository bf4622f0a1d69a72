/*
 * Loads the content workflow XML configuration from a fixed file name under the site's physical
 * path.
 */
namespace Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Contracts.ContentWorkflow.Interfaces;
    using System.Xml.Linq;

    public class ContentWorkflowConfigurationDAL : BaseBusinessDal, IContentWorkflowConfigurationDAL
    {
        private EkRequestInformation _requestInformation;
        private string _filePath;

        /// <summary>
        /// Constructor: initializes base data access layer
        /// <param name="requestInformation">Provides database connection, state and user information.</param>
        /// </summary>
        public ContentWorkflowConfigurationDAL(EkRequestInformation requestInformation) : base(requestInformation)
        {
            // The path is plain concatenation, so PhysicalSitePath must already end with a
            // separator.
            _filePath = requestInformation.PhysicalSitePath + @"Jallavik.Cms.ContentWorkflow.config";
        }

        public System.Xml.Linq.XDocument GetConfiguration()
        {
            // The file is read from disk again on each call, with nothing cached between calls.
            return XDocument.Load(_filePath);
        }
    }
}

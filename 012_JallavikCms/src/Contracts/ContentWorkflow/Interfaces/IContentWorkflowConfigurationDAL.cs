namespace Jallavik.Cms.Contracts.ContentWorkflow.Interfaces
{
    using System.Linq;
    using System.Xml.Linq;

    /// <summary>
    /// Implements DAL layer operations for the Content Workflow Configuration business entity
    /// </summary>
    internal interface IContentWorkflowConfigurationDAL
    {
        /// <summary>
        /// Retrieve the configuration as XML from the jallavik.contentworkflowconfiguration.config file
        /// </summary>
        /// <returns>Returns XDocument which represents the content workflow configuration file contents</returns>
        XDocument GetConfiguration();
    }
}

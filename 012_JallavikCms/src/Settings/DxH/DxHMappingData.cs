using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.DxH
{
	/// <summary>
    /// This class makes it easier to write Mapping information to the database
    /// <example>Pass an instance of this static class into Repository</example>
    /// </summary>
    [Serializable]
    public class DxHMappingData : CmsData<DxHMappingData>
    {
        /// <summary>
        /// The assembly name of the Adapter being used in this formula
        /// </summary>
        public string Adapter { get; set; }

        /// <summary>
        /// The display title of this mapping in Workarea->Settings->DXH->Mapping
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// The connection name used when browsing the given DXH Tree
        /// </summary>
        public string Connection { get; set; }

        /// <summary>
        /// The MappingTaskId of the MapTask being used in this formula
        /// </summary>
        public Guid MappingTaskId { get; set; }

        /// <summary>
        /// Similar to SourceObjectDefinition, except this is the unique ID value of that SourceObjectDefinition from the DptFolder
        /// </summary>
        public string SourceObjectDefinitionId { get; set; }

        /// <summary>
        /// The ObjectDefinition object selected from the DXH Explorer in Workarea that comes from which external system
        /// </summary>
        public string SourceObjectDefinition { get; set; }

        /// <summary>
        /// Similar to TargetObjectDefinition, except this is the unique ID value of that TargetObjectDefinition from the DptFolder
        /// </summary>
        public string TargetObjectDefinitionId { get; set; }

        /// <summary>
        /// The ObjectDefinition object selected that goes into the external system
        /// </summary>
        public string TargetObjectDefinition { get; set; }

        /// <summary>
        /// The Date in which this mapping was created
        /// </summary>
        public DateTime DateCreated { get; set; }

        /// <summary>
        /// The Id of the workflow that can be triggered if this mapping is the recipient of Core->Content->Save
        /// </summary>
        public long WorkflowId { get; set; }

        /// <summary>
        /// The name of the workflow that relates to the WorkflowId field
        /// </summary>
        public string WorkflowName { get; set; }
    }
}

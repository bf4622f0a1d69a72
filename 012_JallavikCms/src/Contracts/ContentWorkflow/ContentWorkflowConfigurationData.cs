namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Defines the application data needed to create and edit content workflows.
    /// </summary>
    [Serializable]
    public class ContentWorkflowConfigurationData
    {
        /// <summary>
        /// Gets or sets the format value.  The format value is used by the UI to display the name of the content workflow in a meaningful way.
        /// </summary>
        /// <value>The content workflow display name.</value>
        public string DisplayName
        {
            // Shown by the interface as the workflow's name.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the type name of the workflow class.
        /// </summary>
        /// <value>The content workflow event class.</value>
        public string ClassName
        {
            // Type name of the workflow class, found in AssemblyName.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the name of the assemble file that contains the definition of the workflow class defined above.
        /// </summary>
        /// <value>The assembly name.</value>
        public string AssemblyName
        {
            // Must name the assembly that holds ClassName.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the activites in the workflow.
        /// </summary>
        /// <value>The activities.</value>
        public List<ContentWorkflowConfigurationActivity> Activities
        {
            // Not created here, so it stays null until a caller assigns it.
            get;
            set;
        }
    }
}

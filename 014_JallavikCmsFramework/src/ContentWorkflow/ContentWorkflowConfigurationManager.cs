/*
 * Reads content workflow configuration: the list of workflows, one workflow, and that workflow's
 * activities, activity names and state transition bookmarks, names and destinations. A workflow is
 * selected by a class name and an assembly name, and the transition queries also take an activity
 * name. Unlike the community managers, these methods have no try and catch, so exceptions pass to
 * the caller without being logged here. The service is built from RequestInformation on first use
 * and cached.
 */
using Jallavik.Cms.Contracts.ContentWorkflow;
using Jallavik.Cms.Framework;
using static Jallavik.Cms.ObjectFactory;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.ContentWorkflow
{
    /// <summary>
    /// Provides access to Content Workflow Configuration.
    /// </summary>
    public class ContentWorkflowConfigurationManager : CmsApi<ContentWorkflowConfigurationManager>
    {
        /// <summary>
        /// Filled by the ConfigurationService getter the first time it is read.
        /// </summary>
        private IContentWorkflowConfigurationManager _configurationService;
        public ContentWorkflowConfigurationManager()
            : base()
        {
        }

        public ContentWorkflowConfigurationManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IContentWorkflowConfigurationManager ConfigurationService
        {
            get
            {
                // Creates the service only once per manager instance. RequestInformation is not
                // read again after that.
                if (_configurationService == null)
                {
                    _configurationService = ObjectFactory.GetContentWorkflowConfigurationManager(RequestInformation);
                }
                return _configurationService;
            }
        }

        public List<ContentWorkflowConfigurationData> GetWorkflowList()
        {
            return ConfigurationService.GetWorkflowList();
        }

        /// <summary>
        /// className and assemblyName are passed as given. Nothing here checks for null or empty
        /// strings.
        /// </summary>
        public ContentWorkflowConfigurationData GetWorkflowItem(string className, string assemblyName)
        {
            return ConfigurationService.GetWorkflowItem(className, assemblyName);
        }

        public List<ContentWorkflowConfigurationActivity> GetWorkflowActivities(string className, string assemblyName)
        {
            return ConfigurationService.GetWorkflowActivities(className, assemblyName);
        }

        public List<string> GetWorkflowActivityNames(string className, string assemblyName)
        {
            return ConfigurationService.GetWorkflowActivityNames(className, assemblyName);
        }

        /// <summary>
        /// The three transition queries below share one argument order, className, assemblyName,
        /// activityName. All are strings, so arguments in the wrong order still compile.
        /// </summary>
        public List<string> GetWorkflowStateTransitionBookmarks(string className, string assemblyName, string activityName)
        {
            return ConfigurationService.GetWorkflowStateTransitionBookmarks(className, assemblyName, activityName);
        }

        public List<string> GetWorkflowStateTransitionNames(string className, string assemblyName, string activityName)
        {
            return ConfigurationService.GetWorkflowStateTransitionNames(className, assemblyName, activityName);
        }

        public List<string> GetWorkflowStateTransitionDestinations(string className, string assemblyName, string activityName)
        {
            return ConfigurationService.GetWorkflowStateTransitionDestinations(className, assemblyName, activityName);
        }

    }
}

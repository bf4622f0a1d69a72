/*
 * Reads the workflow configuration XML once per instance through ContentWorkflowConfigurationDAL.
 * Each Workflow element, with its Activities and Transitions, is mapped into data objects, and
 * lookups are answered from that cached list. Every lookup matches a workflow on both class name
 * and assembly name using ordinal, case-sensitive string equality, and takes the first match.
 * Activity-level lookups then take the first activity with the given name and project one
 * attribute of each of its transitions, in configuration order.
 */
namespace Jallavik.Cms.BusinessObjects.ContentWorkflow
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.Instrumentation;

    public class ContentWorkflowConfiguration : CmsBusinessObject, IContentWorkflowConfigurationManager
    {
        /// <summary>
        /// Stays null until first read. If the DAL returns no document it remains null, and the
        /// next access tries again.
        /// </summary>
        private List<ContentWorkflowConfigurationData> _configuredWorkflows;
        private List<ContentWorkflowConfigurationData> ConfiguredWorkflows
        {
            get
            {
                if (_configuredWorkflows == null)
                {
                    ContentWorkflowConfigurationDAL oConfig = new ContentWorkflowConfigurationDAL(RequestInformation);
                    XDocument xd = oConfig.GetConfiguration();
                    if (xd != null)
                    {
                        // Descendants finds Workflow elements at any depth. If any attribute read
                        // here is missing, Attribute returns null and reading Value throws
                        // NullReferenceException. ToList makes that happen while loading, not
                        // later during a lookup.
                        _configuredWorkflows = xd.Descendants("Workflow").Select(
                            el => new ContentWorkflowConfigurationData
                            {
                                DisplayName = el.Attribute("DisplayName").Value,
                                ClassName = el.Attribute("ClassName").Value,
                                AssemblyName = el.Attribute("AssemblyName").Value,
                                Activities = el.Descendants("Activities").Descendants("Activity").Select(
                                    activity => new ContentWorkflowConfigurationActivity
                                    {
                                        ActivityName = activity.Attribute("ActivityName").Value,
                                        Transitions = activity.Descendants("Transitions").Descendants("Transition").Select(
                                            transition => new ContentWorkflowTransition
                                            {
                                                TransitionName = transition.Attribute("TransitionName").Value,
                                                BookmarkName = transition.Attribute("BookmarkName").Value,
                                                Destination = transition.Attribute("Destination").Value
                                            }).ToList()
                                    }).ToList()
                            }).ToList();
                    }
                }

                return _configuredWorkflows;
            }
        }

        private ContentWorkflowConfiguration()
        {
        }

        public ContentWorkflowConfiguration(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        public List<ContentWorkflowConfigurationData> GetWorkflowList()
        {
            Log.WriteStartMethod();

            try
            {
                // Returns the cached list itself, not a copy, so changes made by the caller are
                // seen by later lookups on this instance. The result is null when there is no
                // configuration.
                return ConfiguredWorkflows;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public ContentWorkflowConfigurationData GetWorkflowItem(string className, string assemblyName)
        {
            Log.WriteStartMethod();

            try
            {
                // Returns null when no workflow matches both names. When the configuration is
                // missing, Where on the null list throws ArgumentNullException.
                return ConfiguredWorkflows.Where(x => x.ClassName == className && x.AssemblyName == assemblyName).FirstOrDefault();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<ContentWorkflowConfigurationActivity> GetWorkflowActivities(string className, string assemblyName)
        {
            Log.WriteStartMethod();

            try
            {
                // Returns the matched workflow's own Activities list, or null when no workflow
                // matches.
                return ConfiguredWorkflows.Where(wf => wf.ClassName == className && wf.AssemblyName == assemblyName)
                    .Select(wf => wf.Activities).FirstOrDefault();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<String> GetWorkflowActivityNames(string className, string assemblyName)
        {
            Log.WriteStartMethod();

            try
            {
                // Builds a new list of activity names for the first matching workflow, or returns
                // null when none matches.
                return ConfiguredWorkflows.Where(wf => wf.ClassName == className && wf.AssemblyName == assemblyName)
                    .Select(wf => wf.Activities.Select(activity => activity.ActivityName).ToList()).FirstOrDefault();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<String> GetWorkflowStateTransitionBookmarks(string className, string assemblyName, string activityName)
        {
            Log.WriteStartMethod();

            try
            {
                // The inner FirstOrDefault picks the first activity with that name, and the outer
                // one picks the first matching workflow. Null comes back when either is not found,
                // while an activity without transitions gives an empty list.
                return ConfiguredWorkflows.Where(wf => wf.ClassName == className && wf.AssemblyName == assemblyName)
                    .Select(wf => wf.Activities.Where(activity => activity.ActivityName == activityName)
                        .Select(activity => activity.Transitions.Select(transition => transition.BookmarkName).ToList()).FirstOrDefault()).FirstOrDefault();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<String> GetWorkflowStateTransitionNames(string className, string assemblyName, string activityName)
        {
            Log.WriteStartMethod();

            try
            {
                // Same lookup as the bookmark method, projecting each transition's TransitionName
                // instead.
                return ConfiguredWorkflows.Where(wf => wf.ClassName == className && wf.AssemblyName == assemblyName)
                    .Select(wf => wf.Activities.Where(activity => activity.ActivityName == activityName)
                        .Select(activity => activity.Transitions.Select(transition => transition.TransitionName).ToList()).FirstOrDefault()).FirstOrDefault();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<String> GetWorkflowStateTransitionDestinations(string className, string assemblyName, string activityName)
        {
            Log.WriteStartMethod();

            try
            {
                // Same lookup again, projecting each transition's Destination.
                return ConfiguredWorkflows.Where(wf => wf.ClassName == className && wf.AssemblyName == assemblyName)
                    .Select(wf => wf.Activities.Where(activity => activity.ActivityName == activityName)
                        .Select(activity => activity.Transitions.Select(transition => transition.Destination).ToList()).FirstOrDefault()).FirstOrDefault();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
    }
}

/*
 * Manages content workflow definitions through add, update, delete, item and list calls, plus an
 * inheritance check for a given object. Each method forwards to a definition service built from
 * RequestInformation on first use. There is no try and catch, so exceptions pass through unlogged.
 */
using Jallavik.Cms.Contracts.ContentWorkflow;
using Jallavik.Cms.Framework;
using static Jallavik.Cms.ObjectFactory;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.ContentWorkflow
{
    /// <summary>
    /// Provides access to contentworkflow definitions
    /// </summary>
    public class ContentWorkflowDefinitionManager : CmsApi<ContentWorkflowDefinitionManager>
    {
        /// <summary>
        /// Cached service, null until DefinitionService is first read.
        /// </summary>
        private IContentWorkflowDefinitionManager _definitionService;
        protected IContentWorkflowDefinitionManager DefinitionService
        {
            get
            {
                // Builds the service once per manager, then reuses it.
                if (_definitionService == null)
                {
                    _definitionService = ObjectFactory.GetContentWorkflowDefinitionManager(RequestInformation);
                }
                return _definitionService;
            }
        }
        public ContentWorkflowDefinitionManager()
            : base()
        {
        }

        public ContentWorkflowDefinitionManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        public ContentWorkflowDefinitionData Add(ContentWorkflowDefinitionData definitionData)
        {
            return DefinitionService.Add(definitionData);
        }

        public ContentWorkflowDefinitionData Update(ContentWorkflowDefinitionData definitionData)
        {
            return DefinitionService.Update(definitionData);
        }

        public void Delete(long definitionId)
        {
            DefinitionService.Delete(definitionId);
        }

        public ContentWorkflowDefinitionData GetItem(long definitionId)
        {
            return DefinitionService.GetItem(definitionId);
        }

        public List<ContentWorkflowDefinitionData> GetList(ContentWorkflowDefinitionCriteria criteria)
        {
            return DefinitionService.GetList(criteria);
        }

        /// <summary>
        /// objectType is a plain string passed through unchanged, so its accepted values are set by
        /// the service, not checked here.
        /// </summary>
        public bool IsInherited(long objectId, string objectType)
        {
            return DefinitionService.IsInherited(objectId, objectType);
        }
    }
}

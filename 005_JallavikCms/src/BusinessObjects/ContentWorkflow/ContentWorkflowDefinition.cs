/*
 * Guards and forwards create, update and delete calls for workflow definitions, then leaves the
 * storage work to ContentWorkflowDefinitionDAL. Add refuses a definition whose content item or
 * folder already inherits a workflow. Update refuses while a workflow instance is in process for
 * that item in the current content language. Add, Update and Delete also refuse any user who fails
 * the permission check. Reads skip these checks: GetItem filters GetList by id. Each call builds
 * its own ContentWorkflowUtilities and DAL from the base RequestInformation, so no state carries
 * from one call to the next.
 */
namespace Jallavik.Cms.BusinessObjects.ContentWorkflow
{
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.Core.Content.DataIO;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Business object behind IContentWorkflowDefinitionManager. The two checking steps in the
    /// write methods run before any DAL call, so a refused request leaves stored definitions
    /// untouched.
    /// </summary>
    public class ContentWorkflowDefinition : CmsBusinessObject, IContentWorkflowDefinitionManager
    {
        #region Private members
        private EkRequestInformation m_requestInformation;
        #endregion

        #region Construction
        /// <summary>
        /// No-arg constructor for ContentWorkflowDefinition class
        /// </summary>
        private ContentWorkflowDefinition() { }

        /// <summary>
        /// Constructor for this class.
        /// </summary>
        /// <param name="requestInformation"></param>
        public ContentWorkflowDefinition(EkRequestInformation requestInformation) : base(requestInformation)
        {
            m_requestInformation = requestInformation;
        }
        #endregion

        #region IContentWorkflowDefinitionManager implementation
        /// <summary>
        /// Adds the particular ContentWorkflowDefinition configuration object.
        /// </summary>
        /// <param name="definitionData"></param>
        /// <returns></returns>
        public ContentWorkflowDefinitionData Add(ContentWorkflowDefinitionData definitionData)
        {
            Log.WriteStartMethod();

            // The finally block writes the end-of-method log entry whether the method returns or
            // throws.
            try
            {
                ContentWorkflowUtilities utility = new ContentWorkflowUtilities(this.RequestInformation);
                bool isInherited = false;
                // The message template is loaded before the target is known and then filled below
                // with the object type and id, so the thrown text names the exact content item or
                // folder.
                string message = GetMessage("lblContentWorkflowInheritanceMsg");

                // A nonzero ContentId makes this a content-level definition; otherwise the
                // definition is treated as folder-level, even if FolderId is also zero. Example:
                // ContentId 0 and FolderId 42 call IsInherited(42, "folder") and format the
                // message with "folder" and "42".
                if (definitionData.ContentId != 0)
                {
                    isInherited = utility.IsInherited(definitionData.ContentId, "content");
                    message = string.Format(message, "content", definitionData.ContentId.ToString());
                }
                else
                {
                    isInherited = utility.IsInherited(definitionData.FolderId, "folder");
                    message = string.Format(message, "folder", definitionData.FolderId.ToString());
                }

                // The inheritance check runs before the permission check, so a user without
                // permission still gets the inheritance message when both conditions hold.
                if (isInherited)
                {
                    throw new CmsException(message);
                }

                // Permission is judged only by the current request's user id.
                if (!utility.IsAllowed(this.RequestInformation.UserId))
                {
                    throw (new CmsException(GetMessage("lbl Contentworkflow no permission")));
                }

                ContentWorkflowDefinitionDAL dal = new ContentWorkflowDefinitionDAL(this.RequestInformation);

                // Returns whatever the DAL hands back for the stored definition.
                return dal.Add(definitionData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the particular ContentWorkflowDefinition configuration object.
        /// </summary>
        /// <param name="definitionData"></param>
        /// <returns></returns>
        public ContentWorkflowDefinitionData Update(ContentWorkflowDefinitionData definitionData)
        {
            Log.WriteStartMethod();

            try
            {
                ContentWorkflowUtilities utility = new ContentWorkflowUtilities(this.RequestInformation);

                // Both ContentId and FolderId go to the check, together with the request's content
                // language. A running instance blocks the update before permission is even
                // checked. Update does not repeat the inheritance check that Add performs.
                if (utility.IsInstanceInProcess(definitionData.ContentId, definitionData.FolderId, this.RequestInformation.ContentLanguage))
                {
                    throw (new CmsException(GetMessage("lbl Contentworkflow cannot update")));
                }

                if (!utility.IsAllowed(this.RequestInformation.UserId))
                {
                    throw (new CmsException(GetMessage("lbl Contentworkflow no permission")));
                }
                ContentWorkflowDefinitionDAL dal = new ContentWorkflowDefinitionDAL(this.RequestInformation);

                return dal.Update(definitionData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the given ContentWorkflowDefinition configuration object.
        /// </summary>
        /// <param name="definitionId"></param>
        public void Delete(long definitionId)
        {
            Log.WriteStartMethod();

            try
            {
                // Delete checks permission only. Unlike Update, it does not look for instances in
                // process.
                if (!new ContentWorkflowUtilities(this.RequestInformation).IsAllowed(this.RequestInformation.UserId))
                {
                    throw (new CmsException(GetMessage("lbl Contentworkflow no permission")));
                }

                ContentWorkflowDefinitionDAL dal = new ContentWorkflowDefinitionDAL(this.RequestInformation);
                dal.Delete(definitionId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a ContentWorkflowDefinition object for the given definition id.
        /// </summary>
        /// <param name="definitionId"></param>
        /// <returns></returns>
        public ContentWorkflowDefinitionData GetItem(long definitionId)
        {
            List<ContentWorkflowDefinitionData> lstDefinitions = null;
            ContentWorkflowDefinitionData definitionData = null;

            Log.WriteStartMethod();

            try
            {
                ContentWorkflowDefinitionCriteria criteria = new ContentWorkflowDefinitionCriteria();
                // The single Id filter reuses the general list query, so GetItem follows the same
                // DAL path as GetList.
                criteria.AddFilter(ContentWorkflowDefinitionProperty.Id, CriteriaFilterOperator.EqualTo, definitionId);
                lstDefinitions = GetList(criteria);
                // Takes the first match, or null when no definition has that id.
                definitionData = lstDefinitions.Any() ? lstDefinitions[0] : null;
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return definitionData;
        }

        /// <summary>
        /// Gets a list of ContentWorkflowDefinition objects using the given criteria.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<ContentWorkflowDefinitionData> GetList(ContentWorkflowDefinitionCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                ContentWorkflowDefinitionDAL dal = new ContentWorkflowDefinitionDAL(this.RequestInformation);
                // The criteria go to the DAL unchanged. Filtering and paging are decided there.
                return dal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Determines if the given ContentWorkflowDefinition will be inherited from navigation.
        /// </summary>
        /// <param name="objectId"></param>
        /// <param name="objectType"></param>
        /// <returns></returns>
        public bool IsInherited(long objectId, string objectType)
        {
            // Runs the same inheritance check that Add uses, for a caller-chosen object type
            // string such as "content" or "folder". It writes no log entries.
            return new ContentWorkflowUtilities(this.RequestInformation).IsInherited(objectId, objectType);
        }
        #endregion
    }
}

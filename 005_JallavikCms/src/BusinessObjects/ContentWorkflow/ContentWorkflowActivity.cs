/*
 * Manages content workflow activities. Each write first checks the caller's permission through
 * ContentWorkflowUtilities, then validates the list, then refreshes the matching item-approval
 * rows through EkContent, and finally persists the activities through ContentWorkflowActivityDAL.
 * Approval rows are described by a VisualBasic Collection keyed UserID, UserGroupID, ContentID and
 * FolderID. The activity's user type picks which of the first two keys carries the id. The
 * workflow definition picks whether the approval targets a content item or a folder. That
 * definition is fetched again for every activity through ObjectFactory. RequestInformation must be
 * set before EkContent is first needed.
 */
namespace Jallavik.Cms.BusinessObjects.ContentWorkflow
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Contracts.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.Instrumentation;
    using Microsoft.VisualBasic;

    public class ContentWorkflowActivity : CmsBusinessObject, IContentWorkflowActivityManager
    {
        #region properties
        /// <summary>
        /// Created on first use of EkContentInstance and then reused for the rest of this object's
        /// life.
        /// </summary>
        private EkContent _ekContentInstance;
        protected EkContent EkContentInstance
        {
            get
            {
                if (_ekContentInstance == null)
                {
                    // Checked only when the instance is first built; once created, the same
                    // EkContent stays in use even if RequestInformation later changes.
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _ekContentInstance = new EkContent(RequestInformation);
                }

                return _ekContentInstance;
            }
        }
        #endregion

        #region constructors and constructor helpers
        private ContentWorkflowActivity()
        {
        }

        public ContentWorkflowActivity(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        internal ContentWorkflowActivity(EkRequestInformation requestInformation, ContentWorkflowActivityDAL dal)
        {
        }
        #endregion

        #region methods

        /// <summary>
        /// Adds the specified activities and their approval items
        /// </summary>
        /// <param name="lstActivityData">ContentWorkflowActivityData List</param>
        /// <returns>ContentWorkflowActivityData List</returns>
        public List<ContentWorkflowActivityData> Add(List<ContentWorkflowActivityData> lstActivityData)
        {
            Log.WriteStartMethod();
            try
            {
                // A null list and an empty list are both rejected before any permission check or
                // database work.
                if (lstActivityData == null || !lstActivityData.Any())
                {
                    throw new Exception("Invalid Data");
                }

                var oUtilitie = new ContentWorkflowUtilities(RequestInformation);
                // Permission is checked for the current request's user before validation, so a
                // caller without permission gets the permission error even when the data is also
                // invalid.
                if (!oUtilitie.IsAllowed(this.RequestInformation.UserId))
                {
                    throw new CmsException(GetMessage("lbl Contentworkflow no permission"));
                }

                // Validation runs before any approval rows are touched, so a validation failure
                // leaves existing approval data as it was.
                oUtilitie.ValiDateActivityData(lstActivityData);
                // delete existing approval items
                lstActivityData.ForEach(p => DeleteApprovalItem(p));

                // Now insert new into Database
                lstActivityData.ForEach(x => AddApprovalItem(x));

                var oActivityDAL = new ContentWorkflowActivityDAL(RequestInformation);
                // Activities are saved only after every approval row has been replaced; the DAL
                // result is returned unchanged.
                return oActivityDAL.Add(lstActivityData);

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the specified activities and their approval items
        /// </summary>
        /// <param name="lstActivityData">ContentWorkflowActivityData List</param>
        /// <returns>ContentWorkflowActivityData List</returns>
        public List<ContentWorkflowActivityData> Update(List<ContentWorkflowActivityData> lstActivityData)
        {
            Log.WriteStartMethod();
            try
            {
                if (lstActivityData == null || !lstActivityData.Any())
                {
                    throw new Exception("Invalid Data");
                }

                var oUtilitie = new ContentWorkflowUtilities(RequestInformation);
                if (!oUtilitie.IsAllowed(this.RequestInformation.UserId))
                {
                    throw new CmsException(GetMessage("lbl Contentworkflow no permission"));
                }

                oUtilitie.ValiDateActivityData(lstActivityData);

                var oActivityDAL = new ContentWorkflowActivityDAL(RequestInformation);
                // Only the first activity's DefinitionId selects the definition whose approval
                // rows are cleared; new rows are then added for every activity in the list.
                oActivityDAL.DeleteUpdateItemApproval(GetContentWfDefinition(lstActivityData[0].DefinitionId));
                lstActivityData.ForEach(x => AddApprovalItem(x));

                return oActivityDAL.Update(lstActivityData);

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }


        /// <summary>
        /// Deletes the activity with the specified id and its approval item
        /// </summary>
        /// <param name="activityId">activityId</param>
        public void Delete(long activityId)
        {
            Log.WriteStartMethod();
            try
            {
                var oUtilitie = new ContentWorkflowUtilities();
                if (!oUtilitie.IsAllowed(this.RequestInformation.UserId))
                {
                    throw new CmsException(GetMessage("lbl Contentworkflow no permission"));
                }

                // The activity is loaded first because the approval keys need its user and
                // definition; its approval rows are removed before the activity row itself is
                // deleted.
                DeleteApprovalItem(GetItem(activityId));
                var oActivityDAL = new ContentWorkflowActivityDAL(RequestInformation);
                oActivityDAL.Delete(activityId);

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves the activity with the specified id
        /// </summary>
        /// <param name="definitionId">activity id</param>
        /// <returns>ContentWorkflowActivityData</returns>
        public ContentWorkflowActivityData GetItem(long definitionId)
        {
            List<ContentWorkflowActivityData> oActivityDataList = null;
            ContentWorkflowActivityData oActivityData = null;
            Log.WriteStartMethod();

            try
            {
                var criteria = new ContentWorkflowActivityCriteria();
                // Filters on the activity Id property with the value passed in, whatever the
                // parameter is called.
                criteria.AddFilter(ContentWorkflowActivityProperty.Id, CriteriaFilterOperator.EqualTo, definitionId);
                oActivityDataList = GetList(criteria);
                // An empty result gives null; with several matches only the first is returned.
                oActivityData = oActivityDataList.Any() ? oActivityDataList[0] : null;
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return oActivityData;

        }

        /// <summary>
        /// Retrieves a list of Activites based on the specified criteria
        /// </summary>
        /// <param name="criteria">ContentWorkflowActivityCriteria</param>
        /// <returns>ContentWorkflowActivityData List</returns>
        public List<ContentWorkflowActivityData> GetList(ContentWorkflowActivityCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                var oActivityDAL = new ContentWorkflowActivityDAL(RequestInformation);
                // Criteria go straight to the DAL, which does all filtering and ordering.
                return oActivityDAL.GetList(criteria);

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        //for legacy basic workflow
        //by definition id, get advanced activities data from db, delete their itemapproval data and insert basic itemapproval data.
        public void SyncAdvancedActivitiestoBasic(long definitionId)
        {
            Log.WriteStartMethod();
            try
            {

                var criteria = new ContentWorkflowActivityCriteria();
                criteria.AddFilter(ContentWorkflowActivityProperty.DefinitionId, CriteriaFilterOperator.EqualTo, definitionId);
                // Activities are read in ascending sort order, so approval rows are rebuilt in
                // workflow order.
                criteria.OrderByField = ContentWorkflowActivityProperty.ActivitySortOrder;
                criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;

                List<ContentWorkflowActivityData> oActivityDataList = GetList(criteria);
                // A definition with no activities leads to no deletes and no adds.
                if (oActivityDataList != null && oActivityDataList.Count > 0)
                {
                    // Every delete runs before any add, so rows inserted in this pass are not
                    // removed by a later delete that uses the same keys.
                    oActivityDataList.ForEach(p => DeleteApprovalItem(p));
                    oActivityDataList.ForEach(q => AddApprovalItem(q));
                }

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        //For advanced
        public void UpdateCMSItemApproval(ContentWorkflowActivityData _activiData)
        {
            var oActivityDAL = new ContentWorkflowActivityDAL(RequestInformation);
            // Passes the activity together with its definition so the DAL has both.
            oActivityDAL.UpdateItemApproval(_activiData, GetContentWfDefinition(_activiData.DefinitionId));
        }

        /// <summary>
        /// Builds the approval key set (user or group, then content or folder) and hands it to
        /// EkContent to insert.
        /// </summary>
        private void AddApprovalItem(ContentWorkflowActivityData _activityData)
        {
            Collection coll = new Collection();
            coll = SetApprovalData(_activityData, coll);
            coll = SetApprovalContentFolderData(_activityData, coll);
            EkContentInstance.AddItemApprovalv2_0(coll);
        }
        /// <summary>
        /// Uses the same key set as AddApprovalItem, so the delete targets the rows that an earlier
        /// add created.
        /// </summary>
        private void DeleteApprovalItem(ContentWorkflowActivityData _activityData)
        {
            Collection coll = new Collection();
            coll = SetApprovalData(_activityData, coll);
            coll = SetApprovalContentFolderData(_activityData, coll);
            EkContentInstance.DeleteItemApprovalv2_0(coll);
        }
        private Collection SetApprovalData(ContentWorkflowActivityData _activityData, Collection pageData)
        {
            // Example: a UserGroup activity with UserId 7 gives a blank UserID and a UserGroupID
            // of 7. Any other user type adds neither key.
            switch (_activityData.UserType)
            {
                case ContentWorkflowUserType.User:
                    // Collection.Add takes the item, the key, before and after; adding a key
                    // already in the collection throws, so each path adds each key once.
                    pageData.Add(_activityData.UserId, "UserID", null, null);
                    pageData.Add("", "UserGroupID", null, null);
                    break;
                case ContentWorkflowUserType.UserGroup:
                    pageData.Add("", "UserID", null, null);
                    pageData.Add(_activityData.UserId, "UserGroupID", null, null);
                    break;
            }
            return pageData;
        }
        private Collection SetApprovalContentFolderData(ContentWorkflowActivityData _activityData, Collection pageData)
        {
            var oWfDefinition = GetContentWfDefinition(_activityData.DefinitionId);
            // A definition bound to content wins over its folder. For example, ContentId 42 yields
            // ContentID 42 and a blank FolderID, while ContentId 0 yields the definition's
            // FolderId instead.
            if (oWfDefinition.ContentId > 0)
            {
                pageData.Add(oWfDefinition.ContentId, "ContentID", null, null);
                pageData.Add("", "FolderID", null, null);
            }
            else
            {
                pageData.Add("", "ContentID", null, null);
                pageData.Add(oWfDefinition.FolderId, "FolderID", null, null);
            }
            return pageData;
        }

        private ContentWorkflowDefinitionData GetContentWfDefinition(long definitionId)
        {
            // Looks up the definition through the workflow definition manager on every call.
            // Nothing is cached here, so each approval key set costs one lookup.
            return ObjectFactory.GetContentWorkflowDefinitionManager(RequestInformation).GetItem(definitionId);
        }
        #endregion

    }
}

/*
 * Submit, Approve and Decline each read their arguments from the dictionary and look up the
 * running instance for the definition and content item through ContentWorkflowInstanceDAL. Each
 * then changes that instance's state, saves it, and makes the matching EkContent call. The
 * instance is saved before the content item is touched, in separate calls, so a failing EkContent
 * call leaves the instance already moved. Activities are matched to an instance through the
 * ActivityName held in CurrentState.
 */
namespace Jallavik.Cms.ContentWorkflow
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms.BusinessObjects.ContentWorkflow;
    using Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Contracts.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;

    /// <summary>
    /// Runs the advanced workflow of a content item. An instance (content_workflow_instance) steps
    /// through the definition's activities in approval order: Submit starts it at the first
    /// activity, each Approve moves it to the next and completes it after the last, Decline ends
    /// it. The content item itself goes through the approval chain that the activities are
    /// mirrored to (submitted, approved or declined on EkContent). The arguments are named:
    /// WorkflowDefinitionId, ContentId, RequestInformation, and FolderId, Comment, ApproverId.
    /// </summary>
    public static class ContentWorkflowManager
    {
        /// <summary>
        /// These values replace the in-process status when an instance ends. Running looks only for
        /// StatusInProcess, so a completed or declined instance is never picked up again.
        /// </summary>
        public const string StatusCompleted = "Completed";
        public const string StatusDeclined = "Declined";

        public static void Submit(Dictionary<string, object> arguments)
        {
            EkRequestInformation requestInformation = RequestInformationOf(arguments);
            long definitionId = LongOf(arguments, "WorkflowDefinitionId");
            long contentId = LongOf(arguments, "ContentId");
            List<ContentWorkflowActivityData> activities = ContentWorkflowUtilities.GetActivities(requestInformation, definitionId);
            // Null when the definition has no activities, in which case MoveTo completes the
            // instance at once.
            ContentWorkflowActivityData first = activities.FirstOrDefault();

            var dal = new ContentWorkflowInstanceDAL(requestInformation);
            // A submit while an instance is running restarts that instance at the first activity
            // rather than adding a second one. Otherwise a new instance begins with an empty
            // state.
            ContentWorkflowInstanceData instance = Running(dal, definitionId, contentId) ?? new ContentWorkflowInstanceData
            {
                DefinitionId = definitionId,
                ContentId = contentId,
                InstanceId = Guid.NewGuid(),
                DateStarted = DateTime.UtcNow,
                CurrentState = string.Empty
            };
            // The ApproverId argument is kept only when there is no first activity; otherwise the
            // activity's user becomes the approver.
            MoveTo(instance, first, LongOf(arguments, "ApproverId"));
            Save(dal, instance);

            // A missing FolderId is passed as 0.
            new EkContent(requestInformation).SubmitForPublicationv2_0(contentId, LongOf(arguments, "FolderId"), "");
        }

        public static void Approve(Dictionary<string, object> arguments)
        {
            EkRequestInformation requestInformation = RequestInformationOf(arguments);
            long definitionId = LongOf(arguments, "WorkflowDefinitionId");
            long contentId = LongOf(arguments, "ContentId");

            var dal = new ContentWorkflowInstanceDAL(requestInformation);
            ContentWorkflowInstanceData instance = Running(dal, definitionId, contentId);
            if (instance != null)
            {
                List<ContentWorkflowActivityData> activities = ContentWorkflowUtilities.GetActivities(requestInformation, definitionId);
                // With activities A, B, C and CurrentState B, current is 1 and the instance moves
                // to C; approving at C completes it. A state naming no activity gives -1, which
                // also completes the instance.
                int current = activities.FindIndex(a => a.ActivityName == instance.CurrentState);
                MoveTo(instance, current >= 0 && current + 1 < activities.Count ? activities[current + 1] : null, instance.ApproverId);
                Save(dal, instance);
            }

            // The content item is approved even when no running instance was found.
            new EkContent(requestInformation).Approvev2_0(contentId, Convert.ToString(Value(arguments, "Comment")));
        }

        public static void Decline(Dictionary<string, object> arguments)
        {
            EkRequestInformation requestInformation = RequestInformationOf(arguments);
            long contentId = LongOf(arguments, "ContentId");

            var dal = new ContentWorkflowInstanceDAL(requestInformation);
            ContentWorkflowInstanceData instance = Running(dal, LongOf(arguments, "WorkflowDefinitionId"), contentId);
            if (instance != null)
            {
                // Records the state being left and ends the instance as declined; the approver is
                // left unchanged.
                instance.PreviousState = instance.CurrentState ?? string.Empty;
                instance.CurrentState = StatusDeclined;
                instance.Status = StatusDeclined;
                instance.DateModified = DateTime.UtcNow;
                Save(dal, instance);
            }

            new EkContent(requestInformation).DeclineApproval2_0(contentId, Convert.ToString(Value(arguments, "Comment")));
        }

        /// <summary>Puts the instance at the activity, or completes it when there is none.</summary>
        private static void MoveTo(ContentWorkflowInstanceData instance, ContentWorkflowActivityData activity, long approverId)
        {
            // A null current state is stored as empty in PreviousState.
            instance.PreviousState = instance.CurrentState ?? string.Empty;
            instance.CurrentState = activity == null ? StatusCompleted : activity.ActivityName;
            instance.Status = activity == null ? StatusCompleted : ContentWorkflowUtilities.StatusInProcess;
            // On completion the approver passed in is kept; Approve passes the instance's own
            // approver, so it stays the same.
            instance.ApproverId = activity == null ? approverId : activity.UserId;
            instance.DateModified = DateTime.UtcNow;
        }

        private static ContentWorkflowInstanceData Running(ContentWorkflowInstanceDAL dal, long definitionId, long contentId)
        {
            var criteria = new ContentWorkflowInstanceCriteria();
            criteria.AddFilter(ContentWorkflowInstanceProperty.DefinitionId, CriteriaFilterOperator.EqualTo, definitionId);
            criteria.AddFilter(ContentWorkflowInstanceProperty.ContentId, CriteriaFilterOperator.EqualTo, contentId);
            criteria.AddFilter(ContentWorkflowInstanceProperty.Status, CriteriaFilterOperator.EqualTo, ContentWorkflowUtilities.StatusInProcess);
            // When several running instances match, the first one the DAL returns is used.
            return dal.GetList(criteria).FirstOrDefault();
        }

        private static void Save(ContentWorkflowInstanceDAL dal, ContentWorkflowInstanceData instance)
        {
            // An instance created in Submit has no Id set here, so it is added; an instance that
            // was found is updated.
            if (instance.Id > 0)
            {
                dal.Update(instance);
            }
            else
            {
                dal.Add(instance);
            }
        }

        private static EkRequestInformation RequestInformationOf(Dictionary<string, object> arguments)
        {
            // Falls back to the current request's information when the argument is missing or is
            // of another type.
            return Value(arguments, "RequestInformation") as EkRequestInformation
                ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
        }

        private static long LongOf(Dictionary<string, object> arguments, string name)
        {
            object value = Value(arguments, name);
            // A missing or null argument reads as 0; a value Convert.ToInt64 cannot convert
            // throws.
            return value == null ? 0 : Convert.ToInt64(value);
        }

        private static object Value(Dictionary<string, object> arguments, string name)
        {
            object value;
            return arguments.TryGetValue(name, out value) ? value : null;
        }
    }
}

namespace Jallavik.Cms.BusinessObjects.ContentWorkflow
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.Core.Content.DataIO;
    using Microsoft.VisualBasic;

    /// <summary>
    /// The rules the content workflow managers share: who may manage workflows, which definition a
    /// content item falls under (its own, else the nearest folder's up the tree), whether a
    /// definition is inherited, whether one of its instances still runs, and what makes a list of
    /// activities valid.
    /// </summary>
    public class ContentWorkflowUtilities : CmsBusinessObject
    {
        /// <summary>The status of an instance that waits for its current activity.</summary>
        public const string StatusInProcess = "InProcess";

        public ContentWorkflowUtilities() { }

        public ContentWorkflowUtilities(EkRequestInformation requestInformation)
            : base(requestInformation) { }

        /// <summary>Administrators may manage content workflows.</summary>
        public bool IsAllowed(long userId)
        {
            if (userId == RequestInformation.UserId)
            {
                return IsAdmin();
            }
            return Content.IsARoleMember((long)EkEnumeration.CmsRoleIds.AdminsGroup, userId, false);
        }

        /// <summary>
        /// The id of the active definition that applies to the content item in the language: its
        /// own, else that of its folder or the nearest folder above; 0 when none does.
        /// </summary>
        public long GetInheritedWorkflowDefinitionId(long contentId, long folderId, int languageId)
        {
            ContentWorkflowDefinitionData definition = contentId > 0 ? FindDefinition(contentId, 0, languageId) : null;
            if (definition == null)
            {
                definition = FindFolderDefinition(folderId, languageId, true);
            }
            return definition == null ? 0 : definition.Id;
        }

        /// <summary>
        /// True when the content item ("content") or folder has no definition of its own while one
        /// above it applies, so that its workflow comes from there.
        /// </summary>
        public bool IsInherited(long objectId, string objectType)
        {
            int languageId = RequestInformation.ContentLanguage;
            if (string.Equals(objectType, "content", StringComparison.OrdinalIgnoreCase))
            {
                return FindDefinition(objectId, 0, languageId) == null
                    && FindFolderDefinition(Content.GetFolderIdForContentId(objectId), languageId, true) != null;
            }
            return FindDefinition(0, objectId, languageId) == null
                && FindFolderDefinition(objectId, languageId, false) != null;
        }

        /// <summary>
        /// True when an instance of the definition of the content item (or, for content id 0, of
        /// the folder) in the language still runs.
        /// </summary>
        public bool IsInstanceInProcess(long contentId, long folderId, int languageId)
        {
            ContentWorkflowDefinitionData definition = contentId > 0
                ? FindDefinition(contentId, 0, languageId)
                : FindDefinition(0, folderId, languageId);
            if (definition == null)
            {
                return false;
            }
            var criteria = new ContentWorkflowInstanceCriteria();
            criteria.AddFilter(ContentWorkflowInstanceProperty.DefinitionId, CriteriaFilterOperator.EqualTo, definition.Id);
            criteria.AddFilter(ContentWorkflowInstanceProperty.Status, CriteriaFilterOperator.EqualTo, StatusInProcess);
            return new ContentWorkflowInstanceDAL(RequestInformation).GetList(criteria).Count > 0;
        }

        /// <summary>
        /// True when the user, or a group the user is in, is assigned an activity of the definition.
        /// </summary>
        public bool IsValidWorkflowUser(long definitionId, long contentId, long userId)
        {
            var groupIds = new HashSet<long>();
            foreach (Collection group in User.GetGroupsUserIsInv2_0(userId, ""))
            {
                groupIds.Add(Convert.ToInt64(group["UserGroupID"]));
            }
            return GetActivities(RequestInformation, definitionId).Any(activity =>
                (activity.UserType == ContentWorkflowUserType.User && activity.UserId == userId)
                || (activity.UserType == ContentWorkflowUserType.Group && groupIds.Contains(activity.UserId)));
        }

        /// <summary>
        /// Throws a CmsException unless every activity names an activity and an approver, all
        /// belong to one definition and no two share an approval order.
        /// </summary>
        public void ValiDateActivityData(List<ContentWorkflowActivityData> activities)
        {
            if (activities == null || activities.Count == 0)
            {
                throw new CmsException("A workflow needs at least one activity.");
            }
            if (activities.Any(a => a == null || string.IsNullOrEmpty(a.ActivityName) || a.UserId <= 0))
            {
                throw new CmsException("Each workflow activity needs a name and an approver.");
            }
            if (activities.Select(a => a.DefinitionId).Distinct().Count() > 1)
            {
                throw new CmsException("The workflow activities belong to more than one definition.");
            }
            if (activities.Select(a => a.ApprovalOrder).Distinct().Count() < activities.Count)
            {
                throw new CmsException("Two workflow activities have the same approval order.");
            }
        }

        /// <summary>The definition's activities in approval order.</summary>
        internal static List<ContentWorkflowActivityData> GetActivities(EkRequestInformation requestInformation, long definitionId)
        {
            var criteria = new ContentWorkflowActivityCriteria();
            criteria.AddFilter(ContentWorkflowActivityProperty.DefinitionId, CriteriaFilterOperator.EqualTo, definitionId);
            criteria.OrderByField = ContentWorkflowActivityProperty.ApprovalOrder;
            criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            return new ContentWorkflowActivityDAL(requestInformation).GetList(criteria).OrderBy(a => a.ApprovalOrder).ToList();
        }

        private ContentWorkflowDefinitionData FindDefinition(long contentId, long folderId, int languageId)
        {
            var criteria = new ContentWorkflowDefinitionCriteria();
            criteria.AddFilter(ContentWorkflowDefinitionProperty.ContentId, CriteriaFilterOperator.EqualTo, contentId);
            criteria.AddFilter(ContentWorkflowDefinitionProperty.FolderId, CriteriaFilterOperator.EqualTo, folderId);
            criteria.AddFilter(ContentWorkflowDefinitionProperty.LanguageId, CriteriaFilterOperator.EqualTo, languageId);
            criteria.AddFilter(ContentWorkflowDefinitionProperty.IsActive, CriteriaFilterOperator.EqualTo, true);
            return new ContentWorkflowDefinitionDAL(RequestInformation).GetList(criteria).FirstOrDefault();
        }

        /// <summary>
        /// The definition of the folder (when includeSelf) or of the nearest folder above it; the
        /// root folder (0) is the last one asked.
        /// </summary>
        private ContentWorkflowDefinitionData FindFolderDefinition(long folderId, int languageId, bool includeSelf)
        {
            var visited = new HashSet<long>();
            long current = includeSelf ? folderId : ParentOf(folderId);
            while (current >= 0 && visited.Add(current))
            {
                ContentWorkflowDefinitionData definition = FindDefinition(0, current, languageId);
                if (definition != null)
                {
                    return definition;
                }
                if (current == 0)
                {
                    break;
                }
                current = ParentOf(current);
            }
            return null;
        }

        private long ParentOf(long folderId)
        {
            if (folderId == 0)
            {
                return -1;
            }
            FolderData folder = Content.GetFolderById(folderId);
            return folder == null ? -1 : folder.ParentId;
        }
    }
}

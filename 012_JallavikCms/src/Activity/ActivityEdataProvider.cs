using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Activity
{
    public enum ActivityCommentProperty : int
    {
        /// <summary>
        /// Implicit ordering from 0. Adding members anywhere but the end renumbers those that
        /// follow.
        /// </summary>
        Id,
        ActivityId,
        Comment,
        UserId, 
        UserAvatar,
        UserDisplayName, 
        DateCreated,
        CanDelete
    }

    public enum ActivityProperty : int
    {
        Id,
        ActivityTypeId,
        ObjectType,
        ObjectId,
        ActionUserId,
        ActionUserDisplayName,
        ActionType,
        ScopeObjectType,
        ScopeObjectId,
        Message,
        LanguageId,
        Date, 
        SiteId,
        CommentCount,
        CanComment,
        UniqueId,

        // The names the business objects of part 005 give these properties.
        UserId,
        ActionUserAvatar,
        ActivityId = Id,
        CreatedDate = Date,
        ObjectTypeId = ObjectType,
        ActionScope = ScopeObjectType,
        ActivityScopeId = ScopeObjectType,
        CreatedBy = ActionUserId,
        LanguageID = LanguageId,
        Guid = UniqueId,

        // The names of part 014 (a community group's activities are those scoped to it).
        Scope = ScopeObjectType,
        CommunityGroupId = ScopeObjectId,

        // The name of part 013 (a locally scoped activity's scope object).
        LocalUserId = ScopeObjectId
    }    

    public enum ActivityTypeProperty : int
    {
        Id,
        Name,
        ObjectType, 
        ActionType,
        Scope,
        DisplayInPreferences,
        IsPublishByDefault,
        SupportsComments
    }
}

/*
 * Numbers the fields of a group as seen by a member. The obsolete Group-prefixed names share the
 * values 0 to 7 with the current names and are hidden from completion, so old code still compiles
 * to the same numbers. The later fields take consecutive values, with UserId and UserName after
 * EnableTodoList. The final names either reuse earlier values or continue past UserName.
 */
using System;
using System.ComponentModel;

namespace Jallavik.Cms
{
    #region public enum UserToCommunityProperty : int

    public enum UserToCommunityProperty : int
    {

        #region Fields

        #region Deprecated Field Names

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Id.")]
        GroupId = 0,
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Name.")]
        GroupName = 1,
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Path.")]
        GroupPath = 2,
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use ParentId.")]
        GroupParentId = 3,
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Level.")]
        GroupLevel = 4,
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Location.")]
        GroupLocation = 5,
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Enroll.")]
        GroupEnroll = 6,
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Deprecated in 8.5.  Use Image.")]
        GroupImage = 7,

        #endregion

        /// <summary>
        /// Explicit values tie each name to its deprecated twin, and ShortDescription follows at 8.
        /// </summary>
        Id = 0,
        Name = 1,
        Path = 2,
        ParentId = 3,
        Level = 4,
        Location = 5,
        Enroll = 6,
        Image = 7,
        ShortDescription,
        LongDescription,
        CreatedUser,
        AdminId,
        EnableDistribute,
        EnableMembersManageFolders,
        DateCreated,
        DateModified,
        EnableGroupEmail,
        EnableDocumentsInNotifications,
        EnableDiscussionBoard,
        EnableCalendar,
        EnableTodoList,
        /// <summary>
        /// UserId is 21 and UserName is 22, while CommunityGroupProperty puts FolderId at 21.
        /// Casting between the two enums therefore lines up only for values 0 to 20.
        /// </summary>
        UserId,
        UserName,

        // The names 009's group lists use: the first four name members above, the rest follow them.
        IsOpenEnrollment = Enroll,
        CreatedUserId = CreatedUser,
        EnableDistributeToSite = EnableDistribute,
        AllowMembersToManageFolders = EnableMembersManageFolders,
        /// <summary>
        /// EmailAddress is 23, up to Hidden at 27. Without the explicit value it would follow
        /// AllowMembersToManageFolders (13) as 14 and collide with DateCreated.
        /// </summary>
        EmailAddress = UserName + 1,
        EmailAccountName,
        EmailPassword,
        MemberCount,
        Hidden
        #endregion
    }
    #endregion
}

/*
 * Numbers community group fields. The obsolete Group-prefixed names share the values 0 to 7 with
 * the current names and are hidden from editor completion. Old code using them still compiles,
 * with a warning, to the same numbers. The members from ShortDescription on take consecutive
 * values from 8, and the names at the end either reuse those values or continue past FolderId.
 */
using System;
using System.ComponentModel;

namespace Jallavik.Cms
{
    public enum CommunityGroupProperty : int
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
          /// These explicit values pin each current name to its deprecated twin, and
          /// ShortDescription then continues at 8.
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
        FolderId,

        // The names 009's group lists use: the first four name members above, the rest follow them.
        IsOpenEnrollment = Enroll,
        CreatedUserId = CreatedUser,
        EnableDistributeToSite = EnableDistribute,
        AllowMembersToManageFolders = EnableMembersManageFolders,
        /// <summary>
        /// ShortDescription is 8, so FolderId is 21 and EmailAddress is 22, up to Hidden at 26.
        /// Without the explicit value, EmailAddress would follow AllowMembersToManageFolders (13)
        /// as 14 and collide with DateCreated.
        /// </summary>
        EmailAddress = FolderId + 1,
        EmailAccountName,
        EmailPassword,
        MemberCount,
        Hidden,

        #endregion
    }
}

using System.ComponentModel;

namespace Jallavik.Cms
{
    #region PrivateMessageProperty

    public enum PrivateMessageProperty : int
    {
        Id,
        FromUserId,
        Date,
        Subject,
        FolderId,
        RecipientUserId,
        IsRead,
        /// <summary>
        /// The names the private message DAL uses: the first ones name the members above, the others are columns of the message views.
        /// </summary>
        DateCreated = Date,
        FolderID = FolderId,
        ToUserID = RecipientUserId,
        FromUserID = FromUserId,
        ReadStatus = IsRead,
        FromUserDisplayName = IsRead + 1,
        FromUserDeleted,
        ToUserDisplayName,
        RecipientId,
        Ext_Values,
        Message,
        RecipientExt_Values,
        /// <summary>
        /// Names the private message manager filters on.
        /// </summary>
        ToUserId = RecipientUserId,
        Group = RecipientExt_Values + 1,
        MessageBox,
        MemberVisibility
    }

    #endregion

    #region MicroMessageProperty

    public enum MicroMessageProperty : int
    {
        MessageId,
        /// <summary>
        /// Explicit values leave gaps: 1, 3 and 8 are unused. Later members follow on from the last
        /// explicit value, so SiteId is 16.
        /// </summary>
        ParentMessageId = 2,
        DateCreated = 4,
        DateModified,
        UserId,
        MessageText,
        FirstName = 9,
        LastName,
        UserName,
        DisplayName,
        Avatar,
        EmailAddress,
        ReplyCount,
        SiteId,

        // The names part 009 (community) gives these properties.
        Id = MessageId
    }
    
    #endregion

}

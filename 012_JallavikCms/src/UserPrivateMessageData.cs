/*
 * Adds one recipient's delivery details to a private message, kept apart from the inherited
 * Recipients array.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class UserPrivateMessageData : PrivateMessageData
    {
        public long PrivateMessageID { get; set; }
        public long ToUserID { get; set; }
        public string ToUserDisplayName { get; set; }
        public bool Read { get; set; }
    }
}

/*
 * Event arguments carrying a tab key; the subclasses add the selected user's or group's data for
 * ProfileBase's selection events.
 */
using System;
using Jallavik.Cms;

namespace Jallavik.Profile
{
    public class OnSelectedArgs : EventArgs
    {
        public string Key { get; set; }
    }
    
    public class OnSelectedUserArgs : OnSelectedArgs
    {
        public UserData ProfileUserData { get; set; }
    }

    public class OnSelectedGroupArgs : OnSelectedArgs
    {
        public GroupData ProfileGroupData { get; set; }
    }
}

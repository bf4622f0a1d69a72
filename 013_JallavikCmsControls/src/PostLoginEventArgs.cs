/*
 * Passes a user's data to event handlers; only the constructor sets it, and User offers no setter.
 */
using System;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls
{
    public class PostLoginEventArgs : System.EventArgs 
    {
        private UserData _userData;

        public PostLoginEventArgs(UserData userData)
        {
            this._userData = userData;
        }

        public UserData User
        {
            get
            {
                return this._userData;
            }
        }
    }
}

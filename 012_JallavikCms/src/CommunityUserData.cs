/*
 * Extends UserData with one free-form Tags string, stored and returned unchanged through a plain
 * get and set.
 */
using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Stores community user information
    /// </summary>
    [Serializable]
    public class CommunityUserData : UserData 
    {
        private string _tags;

        public string Tags
        {
            get { return _tags; }
            set { _tags = value; }
        }
    }
}

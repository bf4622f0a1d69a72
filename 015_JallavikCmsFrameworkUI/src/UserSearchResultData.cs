/*
 * Serializable record for one user search hit: name parts, display name, email, tags, profile URL,
 * avatar and whether the profile is private.
 */
using System;
using System.Collections.Generic;
using System.Web;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class UserSearchResultData
    {
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string DisplayName { get; set; }
        public string Email { get; set; }
        public List<string> Tags { get; set; }
        public string ProfileUrl { get; set; }
        public string Avatar { get; set; }
        public Boolean IsProfilePrivate { get; set; }
    }
}

namespace Jallavik.Cms.Search
{
    using System;

    /// <summary>
    /// Defines the properties of an administrator's credentials,
    /// used to server searches on behalf of that administrator.
    /// </summary>
    [Serializable]
    public class SearchCredentials
    {
        /// <summary>
        /// Gets or sets the NT domain of an administrator.
        /// </summary>
        public string Domain { get; set; }

        /// <summary>
        /// Gets or sets the username of an administrator.
        /// </summary>
        public string Username { get; set; }

        /// <summary>
        /// Gets or sets the password of an administrator.
        /// </summary>
        public string Password { get; set; }
    }
}

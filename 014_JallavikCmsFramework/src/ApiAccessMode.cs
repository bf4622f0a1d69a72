namespace Jallavik.Cms.Framework
{
    /// <summary>
    /// Used to determining the level of CMS database access as based upon
    /// the CMS security mechanisms.
    /// </summary>
    public enum ApiAccessMode
    {
        /// <summary>
        /// Logged in user.
        /// </summary>
        LoggedInUser = 0,

        /// <summary>
        /// CMS Admin.
        /// </summary>
        Admin = 1
    }
}

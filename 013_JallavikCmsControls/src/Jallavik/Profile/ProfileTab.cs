namespace Jallavik.Profile
{
    /// <summary>
    /// The distinct mode ID designation used by the client-side web control.
    /// </summary>
    public enum DocumentTabMode
    {
        /// <summary>
        /// Modes used by the client-side web control.
        /// </summary>
        Content,
        Grid
    }

    /// <summary>
    /// User Profile Tabs, used by PersonalInfo.ascx
    /// </summary>
    public enum DocumentTabContentType
    {
        /// <summary>
        /// Tab content kinds used by PersonalInfo.ascx.
        /// </summary>
        Content,
        Form,
        ForumRss
    }
}

namespace Jallavik.Profile
{
    /// <summary>
    /// The distinct group permission designation used by the client-side web control.
    /// </summary>
    public enum GroupPermission
    {
        /// <summary>
        /// Explicit numeric values that the client-side control compares.
        /// </summary>
        Admin = 0,
        Member = 1,
        None = 2
    }
}

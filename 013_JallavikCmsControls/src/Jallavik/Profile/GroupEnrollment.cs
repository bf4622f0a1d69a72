namespace Jallavik.Profile
{
    /// <summary>
    /// Group enrollment.
    /// </summary>
    public enum GroupEnrollment
    {
        /// <summary>
        /// The distinct enrollment designation used by the client-side web control.
        /// </summary>
        Public,
        /// <summary>
        /// The distinct enrollment designation used by the client-side web control.
        /// </summary>
        Private
    }
}

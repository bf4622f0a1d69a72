namespace Jallavik.Profile
{
    /// <summary>
    /// The distinct user permission designation used by the client-side web control.
    /// </summary>
    public enum UserPermission
    {
        /// <summary>
        /// Implicit values 0, 1 and 2 in declaration order.
        /// </summary>
        Admin,
        Colleague,
        None
	}
}

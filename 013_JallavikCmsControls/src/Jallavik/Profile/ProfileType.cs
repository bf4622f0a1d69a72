namespace Jallavik.Profile 
{
    /// <summary>
    /// The kind of profile mode:  user or group.
    /// </summary>
    public enum ProfileType
    {
        /// <summary>
        /// Used for user profiles.
        /// </summary>
        User,
        /// <summary>
        /// Used for group profiles.
        /// </summary>
        Group
    }

}

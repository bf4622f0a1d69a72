namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum UserGroupProperty
    {
        // User-related Data
        UserId,
        /// <summary>
        /// User fields take 0 through 11 and group fields follow. Inserting a user field shifts
        /// every group value after it.
        /// </summary>
        Username,
        UserFirstName,
        UserLastName,
        UserEmailAddress1,
        UserDisplayName,
        UserAvatar,
        UserAddress,
        UserLatitude,
        UserLongtitude,
        IsMembershipUser,
        UserDeleted,
        
        // Group-related Data
        Id,
        /// <summary>
        /// Group fields continue the numbering after the user fields, so Id here is 12, not 0.
        /// </summary>
        Name,
        Domain,
        GroupType,
        GroupDescription,
        CommunityGroupId,
        IsMembershipGroup,
        UserGroupPath,
        UserCount,
        // Names the data layer (043) sorts groups by.
        Path,
        MembershipGroup,
        /// <summary>
        /// The names the user group DAL uses for the members above.
        /// </summary>
        UserName = Username,
        FirstName = UserFirstName,
        LastName = UserLastName,
        Email = UserEmailAddress1,
        DisplayName = UserDisplayName,
        Avatar = UserAvatar,
        Address = UserAddress,
        Latitude = UserLatitude,
        Longitude = UserLongtitude,
        MemberShipUser = IsMembershipUser,
        Count = UserCount,
        GroupPath = UserGroupPath,
        UserGroupDescription = GroupDescription,
        IsMemberShipGroup = IsMembershipGroup,
        MemberShipGroup = MembershipGroup
    }
}

/*
 * Extends the profile contract with a user permission, a profile access level and a colleague
 * level.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Profile
{
    /// <summary>
    /// IProfileUser user contract.
    /// </summary>
    public interface IProfileUser : IProfile
	{
        UserPermission Permission { get; }
        EkEnumeration.ProfileAccess ProfileAccess { get; }

        ColleagueLevel ColleagueType { get; }
    }
}

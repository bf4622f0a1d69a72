/*
 * Extends the profile contract with a group's permission, enrollment and member status, and with
 * flags for membership, group administration, administration and admin invitation.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Profile
{
    /// <summary>
    /// IProfileGroup profile group contract.
    /// </summary>
    public interface IProfileGroup : IProfile
    {
        GroupPermission Permission { get; }
        GroupEnrollment Enrollment { get; }
        EkEnumeration.GroupMemberStatus MemberStatus { get; }

        bool IsGroupMember { get; }
        bool IsGroupAdmin { get; }

        bool IsAdmin { get; }
        bool IsAdminInvited { get; }
    }
}

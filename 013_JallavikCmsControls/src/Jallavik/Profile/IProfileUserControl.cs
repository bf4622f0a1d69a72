/*
 * Exposes a read-only key, a settable profile id and a user-or-group mode.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Profile
{
    public interface IProfileUserControl
    {
        string Key { get; }

        long ProfileId { get; set;}

        ProfileType Mode { get; set;}
    }
}

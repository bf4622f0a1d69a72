/*
 * Names three widget space scopes, valued 0 to 2 in declaration order.
 */
namespace Jallavik.Cms.Personalization
{
    public enum WidgetSpaceScope
    {
        User,
        CommunityGroup,
        SmartDesktop
    }
}

/*
 * Two ways an adaptive view can be grouped: by breakpoint or by device group.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public enum AdaptiveViewGroupType
    {
        Breakpoint,
        DeviceGroup
    }
}

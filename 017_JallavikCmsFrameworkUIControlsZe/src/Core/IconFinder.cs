/*
 * Declares an empty sealed class visible only inside this assembly.
 */
using Icon = System.Drawing.Icon;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    internal sealed class IconFinder
    {
    }
}

/*
 * Adds no members; controllers map it to a plain SortableProperty.
 */
using Jallavik.Cms.Framework.UI.Controls.ZenteTo;

namespace Jallavik.Cms.Framework.UI.Controls
{
    [System.Serializable]
    public class StringSearchProperty : SortableSearchProperty
    {
    }
}

/*
 * Serializable list of sort properties, filled from inner elements in markup.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls
{
    [System.Serializable]
    public class SortableSearchPropertyCollection : List<SortableSearchProperty>
    {
    }
}

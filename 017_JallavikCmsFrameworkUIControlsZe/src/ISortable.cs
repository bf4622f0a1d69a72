/*
 * Contract for objects that can produce an ordered, non-generic IList.
 */
using System.Collections;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public interface ISortable
    {
        IList BuildOrderdList();
    }
}

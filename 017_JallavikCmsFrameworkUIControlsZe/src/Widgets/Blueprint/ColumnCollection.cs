/*
 * Gives a list of Column objects its own collection type.
 */
using System.Collections.Generic;
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Blueprint
{
    public class ColumnCollection : List<Column>
    {
    }
}

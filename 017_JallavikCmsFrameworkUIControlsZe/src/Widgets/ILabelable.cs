/*
 * Contract exposing a read-only LabelableControlID string for a label to use.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public interface ILabelable
    {
        string LabelableControlID { get; }
    }
}

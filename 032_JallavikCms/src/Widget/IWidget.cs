namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// A widget: the user control that a widget host holds. WidgetPage finds the page from it.
    /// </summary>
    public interface IWidget
    {
    }
}

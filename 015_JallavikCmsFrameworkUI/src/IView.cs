namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// A view that a controller of views (IController&lt;V&gt;) updates: the search, facet, user
    /// and product search views derive from it.
    /// </summary>
    public interface IView
    {
    }
}

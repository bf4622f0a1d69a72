using System.Web.UI;

namespace Jallavik.Cms.Framework.Search.Base
{
    /// <summary>
    /// The base of the search and facet controllers: a control of the page, so the controller keeps
    /// its model in the page's view state and takes its settings from the markup.
    /// </summary>
    public abstract class BaseController : Control
    {
    }
}

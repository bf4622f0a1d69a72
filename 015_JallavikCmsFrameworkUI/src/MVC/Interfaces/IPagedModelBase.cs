/*
 * Marks a model that carries paging information in a settable PageInfo.
 */
namespace Jallavik.Cms.Framework.UI.MVC.Interfaces
{
    public interface IPagedModelBase
    {
        PageInfo ModelPageInfo { get; set; }
    }
}

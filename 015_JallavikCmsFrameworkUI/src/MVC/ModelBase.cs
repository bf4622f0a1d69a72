/*
 * Base for serializable models that carry paging details for paged views.
 */
namespace Jallavik.Cms.Framework.UI.MVC
{
    using Jallavik.Cms.Framework.UI.MVC.Interfaces;

    [System.Serializable]
    public class ModelBase : IPagedModelBase
    {
        public PageInfo ModelPageInfo { get; set; }
    }
}

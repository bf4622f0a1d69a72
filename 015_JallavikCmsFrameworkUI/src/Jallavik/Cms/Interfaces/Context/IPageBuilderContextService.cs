using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Interfaces.Context
{
    /// <summary>
    /// Represents a context service for Page Builder.
    /// </summary>
    public interface IPageBuilderContextService
    {
        /// <summary>
        /// Retrieves a value that indicates if Page Builder is on the current page.
        /// </summary>
        bool IsPageBuilderPage { get; }
        /// <summary>
        /// Id of the current Page Builder page; it is meaningful only when IsPageBuilderPage is
        /// true.
        /// </summary>
        long PageId { get; }

        /// <summary>
        /// Looks up wireframe data by template id.
        /// </summary>
        WireframeData FindByTemplateID(long templateid);
    }
}

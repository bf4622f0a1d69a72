namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// Handles creation of service references for view-related services.
    /// </summary>
    public class ViewFactory
    {
        /// <summary>
        /// Creates a new ITemplateService reference.
        /// </summary>
        /// <returns></returns>
        public static ITemplateService CreateTemplateService()
        {
            // Returns the implementation registered with ServiceFactory.
            return ServiceFactory.Get<ITemplateService>();
        }
    }
}

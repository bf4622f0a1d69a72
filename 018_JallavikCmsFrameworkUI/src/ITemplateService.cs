namespace Jallavik.Cms.Framework.UI
{
    using System.Web.UI;

    /// <summary>
    /// Interface for template-related services
    /// </summary>
    public interface ITemplateService
    {
        /// <summary>
        /// Create and load a template from a given path
        /// </summary>
        /// <param name="control"></param>
        /// <param name="relativePath"></param>
        /// <returns></returns>
        IBindableTemplate Load(Control control, string relativePath);

        /// <summary>
        /// Create and load the default template from the defined key
        /// in the configuration.
        /// </summary>
        /// <param name="control"></param>
        /// <param name="configurationKey"></param>
        /// <returns></returns>
        IBindableTemplate LoadDefaultTemplate(Control control, string configurationKey);
        /// <summary>
        /// Overload that also names which template to load under the configuration key.
        /// </summary>
        IBindableTemplate LoadDefaultTemplate(Control control, string configurationKey, string templateKey);
    }
}

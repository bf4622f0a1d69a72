using System.Configuration;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Configuration;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// Loads a view's template, a user control (.ascx) that is an IBindableTemplate, by its path, or
    /// by the name that the ui section's controls give it: a control's default template has the
    /// control's own name.
    /// </summary>
    public class TemplateService : ITemplateService
    {
        public IBindableTemplate Load(Control control, string relativePath)
        {
            return (IBindableTemplate)control.Page.LoadControl(relativePath);
        }

        public IBindableTemplate LoadDefaultTemplate(Control control, string configurationKey)
        {
            return this.LoadDefaultTemplate(control, configurationKey, configurationKey);
        }

        public IBindableTemplate LoadDefaultTemplate(Control control, string configurationKey, string templateKey)
        {
            UiConfigurationSection section = UiConfiguration.Configuration;
            ControlConfigurationElement controlConfiguration = section == null ? null : section.Controls[configurationKey];
            TemplateConfigurationElement template = controlConfiguration == null ? null : controlConfiguration.Templates[templateKey];
            if (template == null)
            {
                throw new ConfigurationErrorsException(string.Format("The ui section names no template \"{0}\" for the control \"{1}\".", templateKey, configurationKey));
            }

            return this.Load(control, template.Path);
        }
    }
}

using System.Configuration;

namespace Jallavik.Cms.Framework.UI.Configuration
{
    /// <summary>
    /// The "controls" element of the "ui" section: one entry per control (view), by name.
    /// </summary>
    public class ControlConfigurationCollection : ConfigurationElementCollection
    {
        public new ControlConfigurationElement this[string name]
        {
            get { return (ControlConfigurationElement)BaseGet(name); }
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new ControlConfigurationElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((ControlConfigurationElement)element).Name;
        }
    }

    /// <summary>
    /// A control and the templates it may be shown with; its default template has the control's
    /// own name.
    /// </summary>
    public class ControlConfigurationElement : ConfigurationElement
    {
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name
        {
            get { return (string)this["name"]; }
        }

        [ConfigurationProperty("templates")]
        public TemplateConfigurationCollection Templates
        {
            get { return (TemplateConfigurationCollection)this["templates"]; }
        }
    }

    /// <summary>
    /// The templates of a control, by position or by name.
    /// </summary>
    public class TemplateConfigurationCollection : ConfigurationElementCollection
    {
        public TemplateConfigurationElement this[int index]
        {
            get { return (TemplateConfigurationElement)BaseGet(index); }
        }

        public new TemplateConfigurationElement this[string name]
        {
            get { return (TemplateConfigurationElement)BaseGet(name); }
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new TemplateConfigurationElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((TemplateConfigurationElement)element).Name;
        }
    }

    /// <summary>
    /// A template: its name and the virtual path of its user control (.ascx).
    /// </summary>
    public class TemplateConfigurationElement : ConfigurationElement
    {
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name
        {
            get { return (string)this["name"]; }
        }

        [ConfigurationProperty("path", IsRequired = true)]
        public string Path
        {
            get { return (string)this["path"]; }
        }
    }
}

using System;
using System.ComponentModel;
using System.Web.UI;
using System.Xml.XPath;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    /// <summary>
    /// Represents a field used for gathering input from a search field.
    /// </summary>
    /// <remarks>This is to be used when creating an XmlSearchInputView control, which has an ItemTemplate represented by a collection of XmlSearchFieldView objects.</remarks>
    [ToolboxItem(false)]
    public class XmlSearchFieldView : SingleView
    {
        /// <summary>
        /// Template applied when the indexed field is an integer value.
        /// </summary>
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(false)]
        [DefaultValue((string)null)]
        public ITemplate IntegerTemplate { get; set; }

        /// <summary>
        /// Gets and sets the template to apply when the indexed field is a text value.
        /// </summary>
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(false)]
        [DefaultValue((string)null)]
        public ITemplate TextTemplate { get; set; }

        /// <summary>
        /// Gets and sets the template to apply when the indexed field is a multiple choice value.
        /// </summary>
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(false)]
        [DefaultValue((string)null)]
        public ITemplate ChoiceTemplate { get; set; }

        /// <summary>
        /// Gets and sets the template to apply when the indexed field is a decimal value.
        /// </summary>
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(false)]
        [DefaultValue((string)null)]
        public ITemplate DecimalTemplate { get; set; }

        /// <summary>
        /// Gets and sets the template to apply when the indexed field is a boolean value.
        /// </summary>
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(false)]
        [DefaultValue((string)null)]
        public ITemplate BooleanTemplate { get; set; }

        /// <summary>
        /// Gets and sets the template to apply when the indexed field is a date value.
        /// </summary>
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(false)]
        [DefaultValue((string)null)]
        public ITemplate DateTemplate { get; set; }

        /// <summary>
        /// Gets and sets the source XmlField that contains all information about the indexed field including field name and title.
        /// </summary>
        public XmlField Field
        {
            // Throws InvalidCastException if DataItem holds something other than an XmlField.
            get { return (XmlField)DataItem; }
            set
            {
                // At design time nothing is stored, so the getter returns whatever DataItem
                // already held.
                if (!DesignMode)
                {
                    ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
                    ITemplateService templateService = ViewFactory.CreateTemplateService();
                    // The template file is chosen by the field's runtime type name. For example, a
                    // field of type TextField loads Search/Fields/TextField.ascx. A null value
                    // throws here.
                    ItemTemplate = templateService.Load(this, cmsContextService.ServerControlTemplatePath + "/Search/Fields/" + value.GetType().Name + ".ascx");
                    this.DataItem = value;
                }
            }
        }

        /// <summary>
        /// Returns the Control that is part of the template instance and should be the control for which a template was defined.
        /// </summary>
        public Control GetTemplateInstance()
        {
			// Assumes the loaded template placed a container whose first child is the field
			// control. It throws if either level is empty.
			return this.Controls[0].Controls[0];
        }

        /// <summary>
        /// Returns a template instance of the specific type defined from the formcontainer
        /// </summary>
        /// <typeparam name="T">Type to retrieve (must be reference type)</typeparam>
        public T GetTemplateInstance<T>() where T : class
        {
            // Returns null when the control is not of type T, but still throws if the expected
            // children are missing.
            return (this.Controls[0].Controls[0] as T);
        }
    }
}

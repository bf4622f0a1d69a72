/*
 * Base for input widgets whose markup comes from a ValidatingTemplateBase control loaded at init
 * from the CMS template path plus DefaultTemplate. Text, the control to validate and the label
 * target are read through that template once it exists. Before that, Text is kept in a field and
 * copied in at init. Validation rules declared in markup fill ValidationRules. At init, the rules
 * for the template's control are removed and then added again with the current ValidationGroup.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Web.UI;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    /// Validators read the Text property of this control.
    /// </summary>
    [ValidationProperty("Text")]
    [ParseChildren(ChildrenAsProperties = true)]
    public abstract class InputBase<T, K, V> : CompositeWidgetBase, INamingContainer, IValidatableControl<T, V>, IValidatableObject, IInputFieldValue<V>, ILabelable
        where T : class
        where K : AllValidationRules
    {
        /// <summary>
        /// File name joined to the template path and "/ZenteTo/" in OnInit.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        protected abstract string DefaultTemplate { get; }

        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<K> ValidationRules { get; protected set; }

        private K _validationRules;
        private string InvalidTypeMessage => this.GetType().FullName + " may only contain child controls of type Jallavik.Cms.Framework.UI.ZenteTo.ValidationRule";

        public InputBase()
        {
            this.Enabled = true;
            this.ValidationRules = new List<K>();
        }

        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                var cmsContext = ServiceFactory.CreateCmsContextService();
                // The template must load before the rules are added, because ControlToValidate
                // comes from it.
                var control = this.Page.LoadControl(cmsContext.ServerControlTemplatePath + "/ZenteTo/" + this.DefaultTemplate) as ValidatingTemplateBase<T>;
                this.ValidatingTemplate = control as ValidatingTemplateBase<T>;
                this.Controls.Add(this.ValidatingTemplate);

                // Copies text that was set before the template existed.
                if (this.text != null
                    && this.ValidatingTemplate != null)
                {
                    this.ValidatingTemplate.Text = this.text;
                }

                ValidationAPI.RemoveRules(this.ControlToValidate);
                this.AddRules();
            }

            base.OnInit(e);
        }

        protected virtual void AddRules()
        {
            RuleAdder<K>.AddRules(this.ValidationRules, this.ControlToValidate, this.ValidationGroup);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            this.Page.VerifyRenderingInServerForm((Control)this);
            base.Render(writer);
        }

        /// <summary>
        /// Parsed rules get this control's ValidationGroup, and literal text such as whitespace is
        /// skipped. Any other child type throws.
        /// </summary>
        protected override void AddParsedSubObject(object obj)
        {
            if (obj is Rule)
            {
                (obj as Rule).ValidationGroup = this.ValidationGroup;
            }
            else if (!(obj is LiteralControl))
            {
                throw new ArgumentException(this.InvalidTypeMessage);
            }
        }

        [Browsable(true)]
        [Bindable(true)]
        [Description("The name of the validation group to which this validation control belongs. The default is an empty string, which indicates that this property is not set.")]
        public string ValidationGroup
        {
            // Reads from ViewState, so an unset group comes back as an empty string.
            get
            {
                var savedValidationGroup = (string)this.ViewState["ValidationGroup"];
                return savedValidationGroup ?? string.Empty;
            }

            set
            {
                this.ViewState["ValidationGroup"] = value;
                // The group is passed to ValidationAPI only once the control belongs to a page.
                if (this.Page != null)
                {
                    ValidationAPI.SetValidationGroup(this, value);
                }
            }
        }

        public abstract V Value { get; set; }

        /// <summary>
        /// Holds Text while no template is loaded.
        /// </summary>
        private string text;

        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public string Text
        {
            get => this.ValidatingTemplate == null ? this.text : this.ValidatingTemplate.Text;
            // The setter writes to both the template and the field, so the value is kept either
            // way.
            set
            {
                if (this.ValidatingTemplate != null)
                {
                    this.ValidatingTemplate.Text = value;
                }

                this.text = value;
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public ValidatingTemplateBase<T> ValidatingTemplate { get; set; }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Control ControlToValidate => this.ValidatingTemplate == null ? null : this.ValidatingTemplate.ControlToValidate;

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Control Container => this;

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string LabelableControlID => this.ValidatingTemplate == null ? string.Empty : this.ValidatingTemplate.LabelableControlID;
    }
}

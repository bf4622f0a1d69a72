/*
 * Abstract base for templates of widget type T that also take part in labelling and validation.
 * Subclasses supply the label text, the control to validate, its validation group and the labelled
 * control's ID, while the template serves as its own container.
 */
using System.ComponentModel;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    /// <summary>
    /// Absolute base class for validating <see cref="System.Web.UI.ITemplate"/>-derived implementations.
    /// </summary>
    /// <typeparam name="T">The widget type applicable to the template.</typeparam>
    [ToolboxItem(false)]
    public abstract class ValidatingTemplateBase<T> : TemplateBase<T>, ILabelable, Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation.IValidatableTemplate
        where T : class
    {
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public Control Container
        {
            // The template is itself a Control, so it returns itself as the container.
            get { return this; }
        }

        public abstract string Text { get; set; }

        public abstract Control ControlToValidate { get; }

        public abstract string ValidationGroup { get; set; }

        public abstract string LabelableControlID { get; }
    }
}

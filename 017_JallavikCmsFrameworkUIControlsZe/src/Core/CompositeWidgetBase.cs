/*
 * An abstract composite control base that renders its child controls with no wrapping element of
 * its own. It overrides the tag-rendering methods to write nothing, and it hides the inherited
 * style, layout and accessibility properties from designers, IntelliSense and compiled code. Each
 * hidden property still passes its value through to the base control, except ClientIDMode, whose
 * getter is fixed. Derived widgets only need to build their child controls.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    /// <summary>
    /// Defines properties, methods, and events for building composite widgets.
    /// </summary>
    public abstract class CompositeWidgetBase : CompositeControl
    {
        #region Methods
        /// <summary>
        /// Browsable(false) keeps the override out of the designer's property grid, and
        /// EditorBrowsableState.Never keeps it out of IntelliSense; the method stays callable.
        /// </summary>
        [
            Browsable(false),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            // Writing an empty string in place of calling the base method means no opening wrapper
            // tag is emitted. The ID, CSS class and style attributes that the base would place on
            // that tag are therefore never written, so the children render directly into the page.
            writer.Write(string.Empty);
        }

        [
            Browsable(false),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            // Pairs with RenderBeginTag: the base would close a wrapper that was never opened, so
            // the end tag is also suppressed.
            writer.Write(string.Empty);
        }
        #endregion

        #region Hidden Properties
        /// <summary>
        /// Obsolete with error set to true turns any reference resolved to this override into a
        /// compile error. A reference made through a base-class variable resolves to the base
        /// member and still compiles.
        /// </summary>
        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override Unit Height
        {
            // The accessors only forward to the base, so a value stored through a base reference
            // still reaches the base view state.
            get
            {
                return base.Height;
            }
            set
            {
                base.Height = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override Unit Width
        {
            get
            {
                return base.Width;
            }
            set
            {
                base.Width = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override string AccessKey
        {
            get
            {
                return base.AccessKey;
            }
            set
            {
                base.AccessKey = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never),
            DefaultValue(System.Web.UI.ClientIDMode.Predictable)
        ]
        public override ClientIDMode ClientIDMode
        {
            get
            {
                // Reads always report Predictable, whatever was assigned. The setter still stores
                // the assigned value in the base, so the value used when client IDs are generated
                // can differ from what this getter returns.
                return ClientIDMode.Predictable;
            }
            set
            {
                base.ClientIDMode = value;
            }
        }

        /// <summary>
        /// The color, border and font overrides follow the same pattern. With no wrapper tag
        /// rendered, these style values have no element to appear on.
        /// </summary>
        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override Color BorderColor
        {
            get
            {
                return base.BorderColor;
            }
            set
            {
                base.BorderColor = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override BorderStyle BorderStyle
        {
            get
            {
                return base.BorderStyle;
            }
            set
            {
                base.BorderStyle = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override Unit BorderWidth
        {
            get
            {
                return base.BorderWidth;
            }
            set
            {
                base.BorderWidth = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override FontInfo Font
        {
            // Only a getter is overridden because Font is read-only in the base. Its
            // sub-properties, such as size or name, can still be changed on the returned object.
            get
            {
                return base.Font;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override Color ForeColor
        {
            get
            {
                return base.ForeColor;
            }
            set
            {
                base.ForeColor = value;
            }
        }

        /// <summary>
        /// Theming is hidden as well, but it is not disabled: the getter and setter forward to the
        /// base unchanged.
        /// </summary>
        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override bool EnableTheming
        {
            get
            {
                return base.EnableTheming;
            }
            set
            {
                base.EnableTheming = value;
            }
        }

        /// <summary>
        /// SkinID forwards to the base like the other hidden properties, so a skin assigned through
        /// a base reference is still stored on the control.
        /// </summary>
        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override string SkinID
        {
            get
            {
                return base.SkinID;
            }
            set
            {
                base.SkinID = value;
            }
        }
        #endregion
    }
}

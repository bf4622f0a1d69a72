/*
 * Provides a label widget that delegates its rendering to an inner LabelBase. Most properties pass
 * straight through to that inner label, and OnInit adds it as a child so it renders with the
 * widget. During parsing, literal text is gathered into Text until the first child control
 * appears. LabelBase writes the "for" attribute itself by finding the associated control, first
 * from the widget's parent and then from within the widget, and prefers the id an ILabelable
 * control gives.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ToolboxData("<{0}:Label runat=\"server\" Text=\"Label\"></{0}:Label>")]
    [DefaultProperty("Text")]
    [ParseChildren(false)]
    [ControlValueProperty("Text")]
    public class Label : CompositeWidgetBase, ITextControl
    {
        #region Fields
        /// <summary>
        /// Created in the constructor, so the forwarding properties can be used before OnInit adds
        /// it to the tree.
        /// </summary>
        private LabelBase _label;
        #endregion

        #region Properties
        public virtual string AssociatedControlID
        {
            get
            {
                return _label.AssociatedControlID;
            }
            set
            {
                _label.AssociatedControlID = value;
            }
        }

        public virtual string Text
        {
            get
            {
                return _label.Text;
            }
            set
            {
                _label.Text = value;
            }
        }

        /// <summary>
        /// Gets the jQuery selector of the rendered label element.
        /// </summary>
        public string Selector
        {
            get
            {
                // LabelBase uses static client ids, and its OnPreRender replaces its ID; with
                // parent client id "lbl" the selector becomes "#lbl_Label" from then on.
                return "#" + _label.ClientID;
            }
        }

        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool Enabled { get; set; }
        #endregion

        #region Constructors
        public Label()
        {
            _label = new LabelBase();
        }
        #endregion

        #region Overrides
        public override string CssClass
        {
            get
            {
                return _label.CssClass;
            }
            set
            {
                _label.CssClass = value;
                // Set on both the wrapper and the inner label, while the getter reads only the
                // inner one.
                base.CssClass = value;
            }
        }

        public override string ID
        {
            get
            {
                return base.ID;
            }
            set
            {
                // For example, ID "name" gives the inner label "name_labelBase", which
                // LabelBase.OnPreRender later overwrites.
                _label.ID = value + "_labelBase";
                base.ID = value;
            }
        }

        public override short TabIndex
        {
            get
            {
                return _label.TabIndex;
            }
            set
            {
                _label.TabIndex = value;
            }
        }

        public override string ToolTip
        {
            get
            {
                return _label.ToolTip;
            }
            set
            {
                _label.ToolTip = value;
            }
        }

        public override ViewStateMode ViewStateMode
        {
            get
            {
                return _label.ViewStateMode;
            }
            set
            {
                _label.ViewStateMode = value;
            }
        }

        public override bool Visible
        {
            get
            {
                return base.Visible;
            }
            set
            {
                // Keeps the inner label's visibility in step with the wrapper's.
                _label.Visible = base.Visible = value;
            }
        }

        protected override void OnInit(EventArgs e)
        {
            // Adding the child before base initialization places it in the control tree for the
            // rest of the life cycle.
            this.Controls.Add(_label);
            base.OnInit(e);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            // Throws unless the control sits inside a server-side form.
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        protected override void AddParsedSubObject(object obj)
        {
            // Once any child control exists, every later parsed object becomes a child, so text is
            // no longer merged into Text.
            if (this.HasControls())
            {
                base.AddParsedSubObject(obj);
                return;
            }

            LiteralControl literal = obj as LiteralControl;
            if (literal != null)
            {
                // Literal text is appended while no child exists; "Hello " followed by "world"
                // gives Text "Hello world".
                Text = Text + literal.Text;
                return;
            }

            // move any text gathered so far into a literal ahead of the parsed control
            string currentText = Text;
            // Gathered text moves into a literal ahead of the control, which keeps the source
            // order; an empty Text adds no literal.
            if (currentText.Length != 0)
            {
                Text = string.Empty;
                base.AddParsedSubObject(new LiteralControl(currentText));
            }
            base.AddParsedSubObject(obj);
        }
        #endregion
    }

    [ToolboxBitmap(typeof(Label), "Resources.Jallavik.bmp")]
    [ToolboxData("<{0}:Label runat=\"server\" Text=\"Label\"></{0}:Label>")]
    [DefaultProperty("Text")]
    internal class LabelBase : System.Web.UI.WebControls.Label
    {
        public LabelBase()
        {
            this.ClientIDMode = ClientIDMode.Static;
        }

        /// <summary>
        /// An unset view-state value reads as true, so by default the associated control is looked
        /// up in the control tree.
        /// </summary>
        internal bool AssociatedControlInControlTree
        {
            get
            {
                object storedValue = this.ViewState["AssociatedControlNotInControlTree"];
                return storedValue == null || (bool)storedValue;
            }
            set
            {
                this.ViewState["AssociatedControlNotInControlTree"] = value;
            }
        }

        protected override void OnPreRender(EventArgs e)
        {
            // With static client ids this becomes the rendered id, taken from the wrapper's client
            // id plus "_Label".
            this.ID = this.Parent.ClientID + "_Label";
            base.OnPreRender(e);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            string associatedControlId = AssociatedControlID;
            // An empty associated id writes no "for" attribute.
            if (associatedControlId.Length != 0)
            {
                if (AssociatedControlInControlTree)
                {
                    // Searches from the wrapper's parent first, then within the wrapper itself.
                    Control associatedControl = this.Parent.Parent.FindControl(associatedControlId) ?? this.Parent.FindControl(associatedControlId);
                    if (associatedControl == null)
                    {
                        if (!this.DesignMode)
                        {
                            // In design mode a missing control is tolerated and no "for" attribute
                            // is written.
                            throw new ArgumentException("Associated Control ID not found.");
                        }
                    }
                    else
                    {
                        ILabelable labelable = associatedControl as ILabelable;
                        if (labelable != null)
                        {
                            // The ILabelable control decides which element id the label points at.
                            writer.AddAttribute(HtmlTextWriterAttribute.For, labelable.LabelableControlID);
                        }
                        else
                        {
                            writer.AddAttribute(HtmlTextWriterAttribute.For, associatedControl.ClientID);
                        }
                    }
                }
                else
                {
                    // Outside the control tree the id is written verbatim.
                    writer.AddAttribute(HtmlTextWriterAttribute.For, associatedControlId);
                }
            }

            // the "for" attribute is already written, so hide the id from the base rendering
            AssociatedControlID = null;
            // The id is cleared only for the base call so it adds no second "for" attribute, then
            // restored so the property keeps its value.
            base.AddAttributesToRender(writer);
            AssociatedControlID = associatedControlId;
        }
    }
}

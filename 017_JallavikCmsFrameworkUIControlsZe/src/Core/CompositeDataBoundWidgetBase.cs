using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Drawing;
using System.Web.UI.WebControls;
using System.Web.UI.Design;
using System.Collections;
using System.Collections.Specialized;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

///<summary>
///Define an item template that describes the individual items displayed in a list-bound server control or other composite server control.
///</summary>
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core 
{
    /// <summary>
    /// Carries a single data item through a two-way bindable template and copies edited template
    /// values back into that item. The data source is always replaced by a one-item list built from
    /// DataItem, so at most one container is created.
    /// </summary>
    public abstract class CompositeDataBoundWidgetBase : CompositeDataBoundControl
    {
        #region Properties
        /// <summary>
        /// Naming container that hosts the template for the single item. Index values are always 0
        /// because there is only ever one item.
        /// </summary>
        [ToolboxItem(false)]
        public class ViewContainer : Control, IDataItemContainer, INamingContainer
        {
            // To be used in the templated content
            private object _object;

            public ViewContainer(object dataItem)
            {
                _object = dataItem;
            }

            public object DataItem { get { return _object; } }
            public int DataItemIndex { get { return 0; } }
            public int DisplayIndex { get { return 0; } }

            protected override void Render(HtmlTextWriter writer)
            {
                base.Render(writer);
            }
        }
        private ViewContainer _container;
        private IBindableTemplate _itemTemplate;
        private IOrderedDictionary _results;
        private object _result;

        /// <summary>
        /// Gets or sets a value that represents the individual item 
        /// found within the collection of data items associated with 
        /// the composite widget.
        /// </summary>
        public object DataItem
        {
            get
            {
                // The item is kept in ViewState, so it must be serializable to survive a postback.
                _result = ViewState["_dataItem"] as object;
                // Edited values are merged back only when an item exists and the template has
                // produced values. On the first request, before any container exists, Results is
                // null and the stored item is returned unchanged.
                if ((_result != null) && (Results != null))
                {
                    //  Update the widget's model data item:
                    //      Inserts
                    //      Updates
                    //      Deletes
                    UpdateDataItem(_result, Results);
                    // Written back so the merged edits persist into the next postback.
                    ViewState["_dataItem"] = _result;
                }
                return _result;
            }
            set
            {
                //  Treat the composite widget's value as if it were a single item from an imaginary collection:
                this.DataSource = new BindingList<object>() { value };
                ViewState["_dataItem"] = value;
            }
        }

        /// <summary>
        /// Enables access to the most recently modified value(s) found within the
        /// <see cref="ItemTemplate">ItemTemplate</see>.
        /// </summary>
        protected IOrderedDictionary Results 
        { 
            get 
            {
                // Values are extracted lazily, once per request and only after CreateChildControls
                // has created the container. OnBubbleEvent overwrites this cached value with a
                // fresh extraction.
                if (_results == null && _container != null)
                {
                    _results = ExtractBindingValues(_container);
                }

                return _results;
            } 
        }
        
        /// <summary>
        /// Gets or sets an object that contains the collection of HTML 
        /// elements and controls to display for each item in a composite widget.
        /// </summary>
        [Browsable(false)]
        [DefaultValue(null)]
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [PersistenceModeAttribute(PersistenceMode.InnerProperty)]
        [TemplateInstance(TemplateInstance.Single)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public virtual IBindableTemplate ItemTemplate
        {
            get { return _itemTemplate; }
            set { _itemTemplate = value; }
        }

        /// <summary>
        /// Gets or sets the number of items displayed in the
        /// composite widget.
        /// </summary>
        private int ItemCount
        {
            get 
            {
                // Seeds 0 so the cast below never unboxes a null value on the first request.
                if (ViewState["ItemCount"] == null)
                {
                    ViewState["ItemCount"] = 0;
                }

                return (int)ViewState["ItemCount"];
            }
            set 
            {
                ViewState["ItemCount"] = value;
            }
        }

        #endregion

        #region Hidden Properties
        /// <summary>
        /// Each override in this region only forwards to the base member. The compile-time error
        /// from Obsolete(true) and the hidden editor attributes keep callers and the designer from
        /// setting styling on this control.
        /// </summary>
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
            DefaultValue(ClientIDMode.Predictable)
        ]
        public override ClientIDMode ClientIDMode
        {
            get
            {
                // The getter always reports Predictable whatever was set, while the setter still
                // stores the value on the base.
                return ClientIDMode.Predictable;
            }
            set
{
                base.ClientIDMode = value;
            }
        }

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override short TabIndex
        {
            get
            {
                return base.TabIndex;
            }
            set
            {
                base.TabIndex = value;
            }
        }

        //  Style properties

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

        //  Appearance properties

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

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override string ToolTip
        {
            get
            {
                return base.ToolTip;
            }
            set
            {
                base.ToolTip = value;
            }
        }

        //  Layout properties

        [
            Browsable(false),
            Bindable(false),
            Obsolete("These are not supported in this class.", true),
            EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public override Unit Height
        {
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

        #endregion

        #region Events
        protected override void OnInit(EventArgs e)
        {
            //  The content template of the composite widget exists independently from the 
            //  composite widget's template. 
            //  
            //  In the constructor of the composite widget's content template, the base constructor's 
            //  scope was exited and the state of the object could not be used for subsequent calculations.
            //  Only in the Init event are you able to perform operations in the content template.
            if (!this.DesignMode)
            {
                // The getter merges any posted template values, and the setter then rebinds to the
                // result. This runs before base.OnInit, so the data source is in place early in
                // the lifecycle. It is skipped in the designer, where there is no ViewState item
                // to merge.
                DataItem = DataItem;
            }

            base.OnInit(e);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Extracts the values from the item template and places them in a 
        /// string collection.
        /// </summary>
        /// <param name="container"></param>
        /// <returns>Returns the values that are returned from the item template</returns>
        protected virtual IOrderedDictionary ExtractBindingValues(Control container)
        {
            // Throws if no ItemTemplate was assigned.
            return _itemTemplate.ExtractValues(container);
        }

        /// <summary>
        /// Copies each extracted value onto the property of the same name, ignoring case, and
        /// parses strings into Int32, Int64, Double, Single, Boolean, enum or DateTime. Parsing
        /// uses the current culture, so "1,5" reads as 1.5 under a comma-decimal culture.
        /// </summary>
        protected virtual void UpdateDataItem(object dataItem, IOrderedDictionary dictionary)
        {
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(dataItem);

            foreach (DictionaryEntry currentEntry in dictionary)
            {
                PropertyDescriptor p;

                // Find returns null when no property matches a key, and that entry is skipped.
                p = properties.Find((string)currentEntry.Key, true);
                if (p == null)
                {
                    continue;
                }
                object newValue = currentEntry.Value;

                // Values that are not strings are applied as they are. Empty strings are applied
                // only to string or nullable properties; elsewhere a cleared field leaves the old
                // property value in place.
                // A parse failure throws FormatException.
                if (!(currentEntry.Value is string))
                {
                    p.SetValue(dataItem, newValue);
                }
                else if (((string)currentEntry.Value).Length > 0 || p.PropertyType == typeof(string) || Nullable.GetUnderlyingType(p.PropertyType) != null)
                {
                    // Handle the case where the property needs to be cast
                    if (p.PropertyType == typeof(Int32))
                    {
                        newValue = Int32.Parse(((string)currentEntry.Value));

                    }
                    else if (p.PropertyType == typeof(Int64))
                    {
                        newValue = Int64.Parse(((string)currentEntry.Value));
                    }
                    else if (p.PropertyType == typeof(Double))
                    {
                        newValue = Double.Parse(((string)currentEntry.Value));
                    }
                    else if (p.PropertyType == typeof(Single))
                    {
                        newValue = float.Parse(((string)currentEntry.Value));
                    }
                    else if (p.PropertyType == typeof(Boolean))
                    {
                        newValue = Boolean.Parse(((string)currentEntry.Value));
                    }
                    else if (p.PropertyType.BaseType == typeof(System.Enum))
                    {
                        // Detects enums by their direct base type. Enum parsing is case-sensitive
                        // here.
                        newValue = System.Enum.Parse(p.PropertyType, ((string)currentEntry.Value));
                    }
                    else if (p.PropertyType == typeof(DateTime))
                    {
                        newValue = DateTime.Parse(((string)currentEntry.Value));
                    }
                    else if (p.Converter.CanConvertFrom(typeof(string)))
                    {
                        newValue = p.Converter.ConvertFromString(((string)currentEntry.Value));
                    }
                    
                    // Types not listed above and without a string converter receive the raw
                    // string, which SetValue rejects unless the property accepts a string.
                    p.SetValue(dataItem, newValue);
                }
            }
        }

        /// <summary>
        /// Writes nothing, so no wrapping element is emitted around the template output. Style and
        /// attribute properties therefore cannot appear in the markup.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }

        /// <summary>
        /// Populates the contents of the composite widget by using the specified data source.
        /// </summary>
        /// <param name="dataSource"></param>
        /// <param name="dataBinding"></param>
        /// <returns></returns>
        protected override int CreateChildControls(IEnumerable dataSource, bool dataBinding)
        {
            int itemCount = 0;
            
            // The incoming data source is discarded. Reading DataItem here can also merge pending
            // template values.
            dataSource = new List<Object>() { DataItem };
            if (this.DesignMode)
            {
                CreateDesignModeControls();
            }
            else if (ItemTemplate != null)
            {
                foreach (object item in dataSource)
                {
                    // The container is kept in a field so that Results and OnBubbleEvent can
                    // extract values from it later.
                    _container = new ViewContainer(item);
                    ItemTemplate.InstantiateIn(_container);
                    Controls.Add(_container);
                    // DataBind runs after Controls.Add so the template's binding expressions
                    // resolve inside a container that is already in the control tree.
                    _container.DataBind();
                    itemCount++;
                }
            }
            ItemCount = itemCount;
	        return itemCount;
        }

        /// <summary>
        /// Handles an event that bubbles up through the server control hierarchy from a child control.
        /// </summary>
        /// <param name="source"></param>
        /// <param name="args"></param>
        /// <returns></returns>
        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            bool e = base.OnBubbleEvent(source, args);
            // Re-extracts after any child event, such as a button click, so the next DataItem read
            // sees the newest edits. Throws if the template or container is missing.
            _results = _itemTemplate.ExtractValues(_container);
            return e;
        }

        public override void DataBind()
        {
            // When template values exist, DataItem is reassigned first so the merged item becomes
            // the data source before the base binds.
            if (Results != null)
            {
                DataItem = DataItem;
            }
            base.DataBind();
        }

        /// <summary>
        /// Renders the widget's content in Design Mode.
        /// </summary>
        protected virtual void CreateDesignModeControls()
        {
            if (ItemTemplate == null)
            {
                Panel panel = new Panel();
                
                LiteralControl designControls = new LiteralControl();
                designControls.Text = "<strong>" + ID + "</strong>" + "<br/><br/>Define an ItemTemplate for this control to see its output.";
                panel.Controls.Add(designControls);
                this.Controls.Add(panel);
                return;
            }

            // In the designer the template is placed directly in this control, with no
            // ViewContainer around it.
            ItemTemplate.InstantiateIn(this);
        }
        #endregion
        
    }
}

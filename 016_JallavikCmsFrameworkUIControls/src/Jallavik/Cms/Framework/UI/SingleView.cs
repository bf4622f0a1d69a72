/*
 * Abstract data-bound control that renders one object through a two-way bindable ItemTemplate and
 * keeps that object in view state across postbacks. Assigning DataItem stores the object and wraps
 * it in a one-item BindingList as DataSource, and CreateChildControls instantiates the template in
 * a ViewContainer for it and binds it. Reading DataItem later takes the template's extracted
 * values (Results) and parses them onto the stored object through UpdateDataItem, so values
 * entered in the template flow back into the object. OnBubbleEvent refreshes those extracted
 * values, and the begin and end tags render nothing, so only the template output appears.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
namespace Jallavik.Cms.Framework.UI
{
    // *********************************************************************************
    /// <summary>
    /// The SingleView class renders an template passed from a Business Control or
    /// a custom-created user control. SingleView is based on the Repeater class.
    /// </summary>
    public abstract class SingleView : CompositeDataBoundControl
    {
        /// <summary>
        /// Last ViewContainer built by CreateChildControls; Results and OnBubbleEvent extract
        /// template values from it.
        /// </summary>
        private ViewContainer _container;
        private IBindableTemplate _itemTemplate;
        /// <summary>
        /// Cache of the extracted values, filled lazily by Results and replaced by OnBubbleEvent.
        /// </summary>
        private IOrderedDictionary _results;
        private object _result;

        /// <summary>
        /// Stays null until a container exists, and then DataItem returns the stored object without
        /// changes. Once filled, it is kept until OnBubbleEvent re-extracts.
        /// </summary>
        protected IOrderedDictionary Results
        {
            get
            {
                if (_results == null && _container != null)
                {
                    _results = ExtractBindingValues(_container);
                }
                return _results;
            }
        }

        /// <summary>
        /// Two-way binding lets ExtractValues on this template feed values back into DataItem;
        /// TemplateInstance.Single lets the page reach the template's controls directly.
        /// </summary>
        [TemplateContainer(typeof(ViewContainer), BindingDirection.TwoWay)]
        [DefaultValue((string)null)]
        [Browsable(false)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateInstance(TemplateInstance.Single)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public virtual IBindableTemplate ItemTemplate
        {
            get { return _itemTemplate; }
            set
            {
                _itemTemplate = value;
            }
        }

        #region Unsupported Properties
        /// <summary>
        /// The Obsolete attributes below have their error flag set, so using any of these members
        /// from code fails to compile; they are also hidden from the designer and IntelliSense.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        public override string AccessKey
        {
            get { return base.AccessKey; }
            set { base.AccessKey = value; }
        }

        [Browsable(false)]
        [DefaultValue(ClientIDMode.Predictable)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override ClientIDMode ClientIDMode
        {
            // The getter reports Predictable whatever the setter stored on the base.
            get { return ClientIDMode.Predictable; }
            set { base.ClientIDMode = value; }
        }

        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override short TabIndex
        {
            get { return base.TabIndex; }
            set { base.TabIndex = value; }
        }

        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Bindable(false)]
        [Browsable(false)]
        public override Color BackColor
        {
            get { return base.BackColor; }
            set { base.BackColor = value; }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override Color BorderColor
        {
            get { return base.BorderColor; }
            set { base.BorderColor = value; }
        }

        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Bindable(false)]
        public override BorderStyle BorderStyle
        {
            get { return base.BorderStyle; }
            set { base.BorderStyle = value; }
        }

        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public override Unit BorderWidth
        {
            get { return base.BorderWidth; }
            set { base.BorderWidth = value; }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false)]
        [Bindable(false)]
        public override FontInfo Font
        {
            [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
            get 
            {
                return base.Font;
            }
        }

        [Browsable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Bindable(false)]
        public override Color ForeColor
        {
            get { return base.ForeColor; }
            set { base.ForeColor = value; }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        public override bool EnableTheming
        {
            get { return base.EnableTheming; }
            set { base.EnableTheming = value; }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        public override string SkinID
        {
            get { return base.SkinID; }
            set { base.SkinID = value; }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        public override string ToolTip
        {
            get { return base.ToolTip; }
            set { base.ToolTip = value; }
        }

        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Bindable(false)]
        public override Unit Height
        {
            get { return base.Height; }
            set { base.Height = value; }
        }

        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public override Unit Width
        {
            get { return base.Width; }
            set { base.Width = value; }
        }
        #endregion

        /// <summary>
        /// Number of containers created by the last CreateChildControls, kept in view state and
        /// read as 0 when never set.
        /// </summary>
        private int ItemCount
        {
            get
            {
                if (this.ViewState["ItemCount"] == null)
                    this.ViewState["ItemCount"] = 0;

                return (int)this.ViewState["ItemCount"];
            }
            set { this.ViewState["ItemCount"] = value; }
        }

        /// <summary>
        /// Delegates to the template's ExtractValues; a subclass can override it to collect values
        /// another way.
        /// </summary>
        protected virtual IOrderedDictionary ExtractBindingValues(Control container)
        {
            return _itemTemplate.ExtractValues(container);
        }

        protected override void OnInit(EventArgs e)
        {
            // No container exists yet, so the get only reads the object from view state. The set
            // then rebuilds DataSource as a one-item list, giving a postback something to bind.
            if (!DesignMode)
            {
                // Needed to bind properly
                DataItem = DataItem;
            }
            base.OnInit(e);
        }

        protected virtual void UpdateDataItem(Object dataItem, IOrderedDictionary dictionary)
        {
            PropertyDescriptorCollection dataItemType = TypeDescriptor.GetProperties(dataItem);

            // Each extracted entry is written back only when its value is a string and the target
            // property is Int32, Int64, Double, Single, Boolean, an enum, DateTime or string;
            // entries with any other value or property type, and empty strings for any type but
            // string, are skipped.
            foreach (DictionaryEntry entry in dictionary)
            {
                // Keys are cast to string and matched to property names ignoring case.
                var property = dataItemType.Find((string)entry.Key, true);
                var value = entry.Value;

                // Example: the entry "Age" = "42" on an Int32 property is parsed to 42 and set.
                // "Age" = "" is skipped. An empty string on a string property is set as an empty
                // string.
                if (entry.Value is string && (((string)entry.Value).Length > 0 || property.PropertyType == typeof(string)))
                {
                    if (property.PropertyType == typeof(Int32))
                    {
                        value = Int32.Parse((string)entry.Value);
                        property.SetValue(dataItem, value);
                    }
                    else if (property.PropertyType == typeof(Int64))
                    {
                        value = Int64.Parse((string)entry.Value);
                        property.SetValue(dataItem, value);
                    }
                    else if (property.PropertyType == typeof(Double))
                    {
                        value = Double.Parse((string)entry.Value);
                        property.SetValue(dataItem, value);
                    }
                    else if (property.PropertyType == typeof(Single))
                    {
                        value = Single.Parse((string)entry.Value);
                        property.SetValue(dataItem, value);
                    }
                    else if (property.PropertyType == typeof(Boolean))
                    {
                        value = Boolean.Parse((string)entry.Value);
                        property.SetValue(dataItem, value);
                    }
                    else if (property.PropertyType.BaseType == typeof (Enum))
                    {
                        value = Enum.Parse(property.PropertyType, (string) entry.Value);
                        property.SetValue(dataItem, value);
                    }
                    else if (property.PropertyType == typeof(DateTime))
                    {
                        value = DateTime.Parse((string)entry.Value);
                        property.SetValue(dataItem, value);
                    }
                    else if (property.PropertyType == typeof(string))
                    {
                        property.SetValue(dataItem, value);
                    }
                }
            }
        }

        /// <summary>
        /// Each get re-reads the object from view state. When extracted values exist, it writes
        /// them onto the object and stores it again. The set replaces both the view state copy and
        /// DataSource.
        /// </summary>
        public object DataItem
        {
            get
            {
                _result = this.ViewState["_dataItem"];
                if (_result != null && Results != null)
                {
                    UpdateDataItem(_result, Results);
                    this.ViewState["_dataItem"] = _result;
                }

                return _result;
            }
            set
            {
                DataSource = new BindingList<Object>() {value};
                this.ViewState["_dataItem"] = value;
            }
        }

        /// <summary>
        /// The base bubbles the event first, then the template values are re-extracted so later
        /// reads of Results and DataItem use the container's current values.
        /// </summary>
        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            bool handled = base.OnBubbleEvent(source, args);
            _results = _itemTemplate.ExtractValues(_container);

            return handled;
        }

        protected override int CreateChildControls(IEnumerable dataSource, bool dataBinding)
        {
            int index = 0;
            // The dataSource argument is replaced by DataSource. When that is an enumerable, it
            // becomes a one-item list holding DataItem, which also applies any extracted values,
            // so exactly one container is built.
            dataSource = DataSource as IEnumerable;
            if (dataSource is Object)
            {
                dataSource = new List<Object>() { DataItem };
            }
            
            // The designer shows a placeholder in place of the template.
            if (DesignMode)
            {
                CreateDesignModeControls();
            }
            else
            {
                if (ItemTemplate != null)
                {
                    foreach (Object item in dataSource)
                    {
                        // Create a container that the ItemTemplate can inherit from.
                        _container = new ViewContainer(item, index);
                        // Call the InstantiateIn() method from the 
                        // ITemplate interface of the class ItemTemplate to create of user defined
                        // layout within the ViewContainer object
                        ItemTemplate.InstantiateIn(_container);

                        // Add the new child control (a Panel container) to the SingleView
                        // class's control hierarchy
                        Controls.Add(_container);

                        // Bind the data to the newly created ViewContainer
                        _container.DataBind();
                        index++;
                    }
                }
            }


            // Stored for later requests and returned as the number of items created; 0 in design
            // mode or when no template is set.
            ItemCount = index;
            return index;
        }

        /// <summary>
        /// When extracted values exist, round-trips DataItem so they are applied to the stored
        /// object and DataSource is rebuilt from it before binding.
        /// </summary>
        public override void DataBind()
        {
            if (Results != null)
            {
                DataItem = DataItem;
            }
            base.DataBind();
        }

        /// <summary>
        /// Placeholder showing the control's ID and a prompt to define an ItemTemplate.
        /// </summary>
        protected virtual void CreateDesignModeControls()
        {
            Panel container = new Panel();
            LiteralControl control = new LiteralControl();
            control.Text = "<strong>" + ID + "</strong><br/><br/>Define an ItemTemplate for this control to see its output.";
            container.Controls.Add(control);
            Controls.Add(container);
        }

        /// <summary>
        /// Writing an empty string here and in RenderEndTag emits no wrapping element, so only the
        /// child controls render.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            writer.Write(string.Empty);

        }

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }
    }
}

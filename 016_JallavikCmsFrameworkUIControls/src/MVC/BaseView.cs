using System;
using System.Collections;
using System.Collections.Generic;
using System.Web.UI;

using Jallavik.Cms.Framework.UI.Controls.Core;
using Jallavik.Cms.Framework.UI.MVC;
using Jallavik.Cms.Framework.UI.Registration;
using Jallavik.Cms.Framework.UI.Views;

namespace Jallavik.Cms.Framework.UI.Controls.MVC 
{
    /// <summary>
    /// Base class view for a controller model view controller
    /// </summary>
    /// <typeparam name="TC">Type of Controller</typeparam>
    /// <typeparam name="TM">Type of Model</typeparam>
    public abstract class BaseView<TC, TM> : CompositeView, IView<TM>
        where TC : class, UI.MVC.IController<TM>
        where TM : class
    {
        /// <summary>
        /// Assigned either directly through the setter or resolved lazily from ControllerRegistry
        /// the first time Controller is read.
        /// </summary>
        private TC _controller;
        private string _templateName;
        private TM _model;
        private dynamic _viewBag;

        /// <summary>
        /// Full path or relative path to the ascx template.
        /// </summary>
        public abstract string JallavikTemplateName { get; }

        /// <summary>
        /// The controller that routes to this view
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        internal TC Controller 
        {
            get 
            {
                // The registry is consulted only while no controller has been assigned; once one
                // is cached or set programmatically, ModelSourceID is no longer read.
                if (_controller == null) {
                    if (!string.IsNullOrEmpty(ModelSourceID)) {
                        // The registry returns UI.MVC.IController<TM>, and this cast throws
                        // InvalidCastException if the registered controller is not a TC; a missing
                        // entry comes back as null and is reported below instead.
                        _controller = (TC)ControllerRegistry.Get<TM>(ModelSourceID);

                        // A ModelSourceID that names no controller registered in the current
                        // request fails here, rather than leaving a null controller for OnInit to
                        // dereference.
                        if (_controller == null) {
                            throw new InvalidOperationException(this.ID + ": Router " + ModelSourceID + " could not be found!");
                        }
                    }
                    else {
                        // Without ModelSourceID there is nothing to look up, so either the ID must
                        // be set or Controller must be assigned before Init.
                        throw new InvalidOperationException(this.ID + ": The ControllerID property must be set, if the controller is not assigned programatically!");
                    }
                }

                return _controller;
            }
            set 
            {
                _controller = value;
            }
        }

        /// <summary>
        /// The name of the controller this view is connected to.
        /// </summary>
        [System.ComponentModel.DefaultValue("")]
        public string ModelSourceID { get; set; }

        /// <summary>
        /// Custom template path
        /// </summary>
        public virtual String JallavikCustomTemplate { get; set; }

        /// <summary>
        /// Gets a string value that specifies a virtual path to a search and display template file. 
        /// </summary>
        public virtual string TemplateVirtualPath
        {
            get
            {
                // An empty or null override falls back to the template name declared by the
                // subclass, so setting this to "" restores the default path.
                return string.IsNullOrEmpty(_templateName) ? JallavikTemplateName : _templateName;
            }
            set
            {
                _templateName = value;
            }
        }

        /// <summary>
        /// The model object.
        /// </summary>
        public virtual TM Model 
        {
            get 
            {
                return _model;
            }
            set 
            {
                // A model that is itself a sequence of TM becomes the DataSource, so one template
                // is created per element; any other value becomes the single DataItem.
                if (value is IEnumerable<TM>) 
                {
                    this.DataSource = value;
                }
                else 
                {
                    DataItem = value;
                }

                // The field is stored before DataBind so that templates created during binding
                // already see the new Model.
                _model = value;
                // Every assignment rebinds immediately, so each set rebuilds the child controls
                // once.
                DataBind();
            }
        }

        /// <summary>
        /// This event is fired any time a view needs to send data
        /// to the model. The usage of this event is typically
        /// required if the controller needs to send data to the 
        /// page and target views.
        /// </summary>
        public event ModelHandler<TM> ModelUpdateEvent;

        /// <summary>
        /// Internal method to send the update event and model information.
        /// </summary>
        /// <param name="sender">The object sending the event</param>
        /// <param name="model">The model to send</param>
        public void SendUpdateEvent(object sender, TM model) 
        {
            // With no subscribers the update is silently dropped.
            if (ModelUpdateEvent != null) 
            {
                ModelUpdateEvent(sender, model);
            }
        }

        /// <summary>
        /// The view bag object used to send data to the template. This object 
        /// allows the caller of a view to send data to a ascx template.
        /// </summary>
        public object ViewBag
        {
            get
            {
                return _viewBag;
            }
            set
            {
                _viewBag = value;

                // The bag is forwarded only when ModelTemplate is a BaseTemplate<TC,TM>; templates
                // loaded later through LoadTemplate are not updated here.
                var locatedModelTemplate = ModelTemplate as BaseTemplate<TC,TM>;

                if (locatedModelTemplate != null)
                {
                    locatedModelTemplate.UpdateViewBag(_viewBag);
                }
            }
        }

        /// <summary>
        /// Creates the control hierarchy used to render the composite view using the
        /// specified data source.
        /// </summary>
        /// <param name="dataSource">The data source.</param>
        /// <param name="dataBinding">A value indicating whether the CompositeView is using data-binding methods to create the child controls.</param>
        /// <returns>
        /// The number of items created in the collection. This will
        /// always be equal to the number of items in dataSource.
        /// </returns>
        protected override int CreateChildControls(IEnumerable dataSource, bool dataBinding)
        {
            var count = 0;

            // The dataSource argument is ignored; items always come from this view's DataSource,
            // or from DataItem when DataSource is not enumerable.
            dataSource = this.DataSource as System.Collections.IEnumerable;

            if (dataSource == null) 
            {
                // Wrapping DataItem in a one-element list yields exactly one item even when
                // DataItem is null, so a view with no model still creates one container.
                dataSource = new System.Collections.Generic.List<object>() { this.DataItem };
            }

            if (this.DesignMode)
            {
                CreateDesignModeControls();
            }

            // When not data binding, no containers are created and zero is returned.
            if (dataBinding) 
            {
                foreach (var item in dataSource) 
                {
                    // CurrentItemIndex and the container index both follow the enumeration
                    // position, e.g. 0, 1, 2 for a three-item source.
                    this.CurrentItemIndex = count;
                    var containerControl = new ViewContainer(item, count);

                    var templateToUse = this.ModelTemplate;

                    // Without a ModelTemplate, a template is loaded anew for every item, because
                    // each instance adds itself to a single container.
                    if (templateToUse == null) 
                    {
                        templateToUse = this.LoadTemplate();
                    }

                    templateToUse.InstantiateIn(containerControl);

                    // The container joins the control tree before DataBind so that its
                    // data-binding expressions resolve against a parented control.
                    this.Controls.Add(containerControl);

                    containerControl.DataBind();

                    count++;
                }
            }

            return count;
        }

        /// <summary>
        /// Loads the correct template. This will load back to the default template 
        /// if a custom template was not specified.
        /// </summary>
        /// <returns></returns>
        protected virtual IBindableTemplate LoadTemplate() 
        {
            // Only an unchanged TemplateVirtualPath goes through the template service; the custom
            // template is passed along only when it is set.
            if (this.JallavikTemplateName.Equals(this.TemplateVirtualPath) && string.IsNullOrEmpty(this.JallavikCustomTemplate))
            {
                var service = ViewFactory.CreateTemplateService();
                return service.LoadDefaultTemplate(this, this.TemplateVirtualPath);
            }
            else if (this.JallavikTemplateName.Equals(this.TemplateVirtualPath) && !string.IsNullOrEmpty(this.JallavikCustomTemplate))
            {
                var service = ViewFactory.CreateTemplateService();
                return service.LoadDefaultTemplate(this, this.TemplateVirtualPath, this.JallavikCustomTemplate);
            }
            else
            {
                // An overridden TemplateVirtualPath is compiled straight from that path and must
                // produce an IBindableTemplate, or the cast throws.
                return (IBindableTemplate)System.Web.Compilation.BuildManager.CreateInstanceFromVirtualPath(this.TemplateVirtualPath, typeof(Control));
            }
        }

        /// <summary>
        /// Raises the System.Web.UI.Control.Init event. 
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);

            // Resolving the controller here throws at Init when ModelSourceID is missing or
            // unregistered, so the controller must be registered or assigned before this view
            // initialises.
            var controller = this.Controller;

            // Each Init adds this view again; the controller's Views list is what lets it reach
            // its views.
            controller.Views.Add((IView<TM>)this);
        }

        #region "Not Supported Inherited Properties"

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.DefaultValue(ClientIDMode.Predictable)]
        [Obsolete("These are not supported in this class.", true)]
        public override ClientIDMode ClientIDMode
        {
            get
            {
                // The getter always reports Predictable, whatever value was stored through the
                // setter.
                return ClientIDMode.Predictable;
            }
            set
            {
                base.ClientIDMode= value;
            }
        }

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Drawing.Color BackColor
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Drawing.Color BorderColor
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Web.UI.WebControls.Unit BorderWidth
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Web.UI.WebControls.FontInfo Font
        {
            get
            {
                return base.Font;
            }
        }

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Drawing.Color ForeColor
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
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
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
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Web.UI.WebControls.Unit Height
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

        /// <summary>
        /// Not supported. 
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override System.Web.UI.WebControls.Unit Width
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
    }
}

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Collections.Specialized;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    /// <summary>
    /// Provides executable code for designers who create custom Templates for use within a composite widget.
    /// </summary>
    /// <typeparam name="T">Generic container for initialization of Template to widgets.</typeparam>
    [ToolboxItem(false)]
    public abstract class TemplateBase<T> : UserControl, IBindableTemplate where T : class
    {
        /// <summary>
        /// When overridden in a derived class, allows you to develop your own methods for initialization.
        /// </summary>
        protected abstract void OnInitialize(Object sender, EventArgs e);

        /// <summary>
        /// When overridden in a derived class, allows you to develop your own methods for registering resources.
        /// </summary>
        protected abstract void OnRegisterResources(Object sender, EventArgs e);

        /// <summary>
        /// When overridden in a derived class, allows you to develop your own methods for prerendering events.
        /// </summary>
        protected abstract void OnReady(Object sender, EventArgs e);

        /// <summary>
        /// Creates a container to hold prerendering of the template before binding.
        /// </summary>
        /// <returns>Returns controller containment</returns>
        protected T ControlContainer
        {
            get 
            {
                // Null when the naming container is not a T. During use inside the widget, the
                // naming container is the ViewContainer.
                return NamingContainer as T;
            }
        }

        protected event EventHandler<EventArgs> Initialize;
        protected event EventHandler<EventArgs> RegisterResources;
        protected event EventHandler<EventArgs> Ready;

        /// <summary>
        /// Raises the Init event. Overrides the <see cref="M:System.Web.UI.Control.OnInit(System.EventArgs)">OnInit(System.EventArgs)</see> method.
        /// </summary>
        /// <param name="e">E</param>
        protected override void OnInit(EventArgs e)
        {
            // The handlers are attached on every Init, so a second Init call on the same instance
            // would add them twice.
            Initialize += new EventHandler<EventArgs>(OnInitialize);
            RegisterResources += new EventHandler<EventArgs>(OnRegisterResources);
            Ready += new EventHandler<EventArgs>(OnReady);

            // Initialize runs before base.OnInit, so the subclass set-up happens before the base
            // raises the Init event.
            Initialize(this, e);
            base.OnInit(e);
        }

        protected override void OnPreRender(EventArgs e)
        {
            // Resource registration and Ready run only while this control is visible. They are
            // called directly rather than through their events.
            if (this.Visible)
            {
                OnRegisterResources(this, e);
                OnReady(this, e);
            }

            base.OnPreRender(e);
        }

        public virtual IOrderedDictionary ExtractValues(Control container)
        {
            // The default returns no values, so the widget merges nothing unless a subclass
            // overrides this method.
            return new OrderedDictionary();
        }

        public void InstantiateIn(Control container)
        {
            // The template adds itself as the control, so one instance can live in only one
            // container at a time. A second call moves it.
            container.Controls.Add(this);
        }
    }
}

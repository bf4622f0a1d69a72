namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web;
    using System.Web.UI;

    [Serializable]
    public class Package : AggregatableComponent
    {
        #region Members

        /// <summary>
        /// Can hold files and nested packages; order decides the order of registration.
        /// </summary>
        public List<Component> Components;

        public Package()
        {
            Components = new List<Component>();
        }
        
        /// <summary>
        /// Registers all JavaScript components in the package.
        /// </summary>
        /// <param name="control">A control on the page.</param>
        /// <param name="aggregate">Determines whether JavaScript is aggregated.</param>
        public virtual void RegisterJS(Control control, bool aggregate = true)
        {
            this.RegisterJS(control, aggregate, false);
        }

        /// <summary>
        /// Registers all JavaScript components in the package.
        /// </summary>
        /// <param name="control">A control on the page.</param>
        /// <param name="aggregate">Determines whether JavaScript is aggregated.</param>
        /// <param name="prepend">
        /// Determines if the registered package is prepended to the control tree. 
        /// The internal overload is necessary to track the recursive nature of registering child packages while not exposing the prepend flag. 
        /// </param>
        internal void RegisterJS(Control control, bool aggregate, bool prepend)
        {
            // When prepending, components are walked in reverse so that, after each is put in
            // front, the list keeps its order.
            IEnumerable<Component> components = prepend ? Enumerable.Reverse(this.Components) : this.Components;
           
            foreach (AggregatableComponent component in components.OfType<AggregatableComponent>())
            {
                if (component is JavaScript)
                {
                    // Only JavaScript components are registered here; CSS and others are skipped.
                    component.Register(control, aggregate, prepend);
                }
                else if (component is Package)
                {
                    (component as Package).RegisterJS(control, aggregate, prepend);
                }
            }
        }

        /// <summary>
        /// Registers the CSS components of a package.
        /// </summary>
        /// <param name="control">A control on the page.</param>
        /// <param name="aggregate">Determines whether the CSS are aggregated.</param>
        public virtual void RegisterCss(Control control, bool aggregate = true)
        {
            this.RegisterCss(control, aggregate, false);
        }

        internal void RegisterCss(Control control, bool aggregate, bool prepend = false)
        {
            IEnumerable<Component> components = prepend ? Enumerable.Reverse(this.Components) : this.Components;
            
            foreach (AggregatableComponent component in components.OfType<AggregatableComponent>())
            {
                if (component is Css)
                {
                    component.Register(control, aggregate, prepend);
                }
                else if (component is Package)
                {
                    (component as Package).RegisterCss(control, aggregate, prepend);
                }
            }
        }

        /// <summary>
        /// Registers the components of a package.
        /// </summary>
        /// <param name="control"></param>
        public override void Register(Control control)
        {
            this.Register(control, true, false);
        }
        
        /// <summary>
        /// Registers the components of a package.
        /// </summary>
        /// <param name="control">A control on the page.</param>
        /// <param name="aggregate">Determines whether the files are aggregated.</param>
        public override void Register(Control control, bool aggregate = true)
        {
            this.Register(control, aggregate, false);
        }

        /// <summary>
        /// Registers the components of a package.
        /// </summary>
        /// <param name="control">A control on the page.</param>
        /// <param name="aggregate">Determines whether the files are aggregated.</param>
        /// <param name="prepend">Whether to prepend any new controls.</param>
        internal override void Register(Control control, bool aggregate, bool prepend)
        {
            // CorePackage should always be prepended.
            if (this is CorePackage)
            {
                // Core is always put in front, so its scripts come before those of any other
                // package.
                prepend = true;
            }

            // If prepending, reverse the order of the components so that Jquery gets placed before validation for example.
            IEnumerable<Component> components = prepend ? Enumerable.Reverse(this.Components) : this.Components;
            
            foreach (Component component in components)
            {
                // Null entries are skipped rather than failing.
                if (component != null)
                {
                    if (component is AggregatableComponent)
                    {
                        (component as AggregatableComponent).Register(control, aggregate, prepend);
                    }
                    else
                    {
                        // Non-aggregatable components such as DynamicComponent take only the
                        // control.
                        component.Register(control);
                    }
                }
            }
        }

        #endregion
    }
}

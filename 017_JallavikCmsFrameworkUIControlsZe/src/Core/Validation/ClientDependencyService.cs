using System;
using System.Collections.Generic;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    using Packaging = Jallavik.Cms.Framework.UI;
    /// <summary>
    /// The service that registers resources based on control types
    /// </summary>
    public class ClientDependencyService : IClientDependencyService
    {
        /// <summary>
        /// Creates the ClientDependencyService
        /// </summary>
        public ClientDependencyService()
        {
        }

        #region Nested Types
        private class ControlPackageItem
        {
            public ControlPackageItem()
            {
            }
            public ControlPackageItem(Packaging.Package package)
                :this()
            {
                this.Package = package;
            }

            public ControlPackageItem(Packaging.Package package, Control control)
                : this(package)
            {
                this.Control = control;
            }

            public Control Control { get; set; }

            public Packaging.Package Package { get; set; }
        }
        #endregion

        /// <summary>
        /// The lock object
        /// </summary>
        private static object threadlock = new object();

        /// <summary>
        /// The control/package items to register
        /// </summary>
        private List<ControlPackageItem> _controlPackageItems;
        private List<ControlPackageItem> Items
        {
            // The item list is created on first use and belongs to this instance, so each service
            // instance keeps its own queue.
            get { return _controlPackageItems ?? (_controlPackageItems = new List<ControlPackageItem>()); }
        }

        /// <summary>
        /// The parent Page
        /// </summary>
        private Page _page;

        /// <summary>
        /// Whether or not this class has been initialized
        /// </summary>
        private bool _isInitialized = false;

        /// <summary>
        /// Registers dependencies for validation purposes
        /// </summary>
        /// <param name="control">The control to validate</param>
        /// <param name="rule">The rule to use for validation</param>
        public void RegisterDependenciesForValidation(Control control, Rule rule)
        {
            // The default puts the jQuery validation plugin into a new empty package on each call.
            RegisterDependenciesForValidation(control, rule, Packaging.Packages.jQuery.Plugins.Validation, new Packaging.Package());
        }

        /// <summary>
        /// Registers dependencies for validation purposes
        /// </summary>
        /// <param name="control">The control to validate</param>
        /// <param name="rule">The rule to validate against</param>
        /// <param name="validationPackage">Any extra packages</param>
        /// <param name="package">The package to use to register all dependencies</param>
        public void RegisterDependenciesForValidation(Control control, Rule rule, Packaging.Package validationPackage, Packaging.Package package)
        {
            //Ensure args aren't null
            if (control == null || rule == null)
            {
                throw new ArgumentNullException();
            }

            //Add any extra package (e.g. validation)
            if (validationPackage != null)
            {
                package.Components.Add(validationPackage);
            }

            //Add any extra dependencies that are rules specific
            switch (rule.GetType().Name)
            {
                case "AllUppercaseRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_AllUpperCase);
                    break;
                case "AllLowercaseRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_AllLowerCase);
                    break;
                case "AlphaOnlyRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_AlphaOnly);
                    break;
                // Date, decimal and integer rules also need Globalization for culture-aware
                // parsing on the client.
                case "DateRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_DateByFormat);
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Globalization);
                    break;
                case "DecimalRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_Decimal);
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Globalization);
                    break;
                case "EmailListRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_EmailList);
                    break;
                case "IntegerRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_Integer);
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Globalization);
                    break;
                case "NotJustWhitespaceRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_NotJustWhiteSpace);
                    break;
                case "RegexRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_RegExp);
                    break;
                case "UrlSchemaRule":
                    package.Components.Add(Packaging.Packages.jQuery.Plugins.Validation_URLSchema);
                    break;
            }

            //Add the package to the list of packages to load onPreRender
            AddPackage(package, control);
        }

        /// <summary>
        /// Adds the given package to the queue of items to be registered
        /// </summary>
        /// <param name="package">The package to register</param>
        /// <param name="control">The control to register it on</param>
        protected void AddPackage(Packaging.Package package, Control control)
        {
            // Initialize has to run first so the first item also hooks PreRenderComplete on the
            // page.
            Initialize(control);
            Items.Add(new ControlPackageItem(package, control));
        }

        /// <summary>
        /// Initializes the service if it isn't initialize already
        /// </summary>
        /// <param name="control">The control to initialize it with</param>
        protected void Initialize(Control control)
        {
            //Ensure it's not already initialize before doing anything!
            if (_isInitialized)
            {
                return;
            }

            // This check already ensures the Page is set, so the guard below cannot trigger.
            if (control == null || control.Page == null)
            {
                throw new ArgumentNullException();
            }
            //Save page
            this.Page = control.Page;

            if (this.Page == null)
            {
                throw new InvalidOperationException("Controls' Page property cannot be null! (Control must be added to the page before assigning rules to it)");
            }

            //This could have multiple threads reach it, so ensure that ONLY ONE gets to take control control
            lock (threadlock)
            {
                //Ensure it's not already initialize before doing anything!
                if (!_isInitialized)
                {
                    _isInitialized = true;

                    //Hook the pre-render event
                    Page.PreRenderComplete += new EventHandler(RegisterPackages);
                }
            }
        }

        /// <summary>
        /// Goes through all registered packages and registers them. (Would occur onPreRender)
        /// </summary>
        /// <param name="sender">The sender of the event</param>
        /// <param name="e">The args of the event</param>
        protected void RegisterPackages(object sender, EventArgs e)
        {
            //We only need to register the packages ONCE!!!
            this.Page.PreRenderComplete -= new EventHandler(RegisterPackages);

            //Go through each item and register it
            foreach (var next in Items)
            {
                //Only register it if it will show up on the page!
                if (next.Control.Visible)
                {
                    ((Packaging.AggregatableComponent)next.Package).Register(next.Control, true);
                }
            }
        }

        /// <summary>
        /// Gets or sets the Page being registered
        /// </summary>
        protected Page Page
        {
            get { return _page; }
            set { _page = value != null ? value: value.Page; }
        }
    }
}

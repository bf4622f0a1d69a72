using System;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using System.Web.UI;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Abstract base class for a component that needs to register its dependencies to the Jallavik framework.
    /// </summary>
    public abstract class RegistrationControlBase : System.Web.UI.WebControls.PlaceHolder
    {
        /// <summary>
        /// Constructor for this component.
        /// </summary>
        public RegistrationControlBase()
        {
        }

        /// <summary>
        /// Flag to indicate to the parent class if this instance should load the literal or block handlers.
        /// </summary>
        protected virtual bool IsBlock
        {
            get
            {
                throw new NotImplementedException("RegistrationControlBase: IsBlock is not implemented");
            }
        }

        /// <summary>
        /// Jallavik control OnPreRender
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPreRender(EventArgs e)
        {
            // In a full request, registration happens in PreRender so scripts are queued before
            // the page writes them out.
            if (!this.DesignMode && this.Visible && !this.IsAjax)
            {
                Register();
            }
            base.OnPreRender(e);
        }

        /// <summary>
        /// Render the control on the client.
        /// </summary>
        /// <param name="writer">Recieved to this point.</param>
        protected override void Render(HtmlTextWriter writer)
        {
            this.Page.VerifyRenderingInServerForm(this);

            // In an async postback, registration waits until Render, and happens only if this
            // control is inside an UpdatePanel being re-rendered. Otherwise the client would get
            // scripts for markup it does not replace.
            if (!this.DesignMode && this.Visible && IsAjax)
            {
                if (IsAjaxSafe())
                    Register();
            }
            base.Render(writer);
        }

        /// <summary>
        /// Indicate to render routine that this postback is an Ajax call.
        /// </summary>
        private bool IsAjax
        {
            get
            {
                bool ajax = false;

                ScriptManager scriptManager = ScriptManager.GetCurrent(this.Page);
                if (scriptManager != null && scriptManager.IsInAsyncPostBack == true)
                {
                    ajax = true;
                }
                return ajax;
            }
        }

        /// <summary>
        /// This returns true outside async postbacks, although Render only calls it during one.
        /// </summary>
        private bool IsAjaxSafe()
        {
            bool ajaxSafe = true;

            ScriptManager scriptManager = ScriptManager.GetCurrent(this.Page);
            if (scriptManager != null && scriptManager.IsInAsyncPostBack == true)
            {
                ajaxSafe = IsInUpdatingUpdatePanel();
            }
            return ajaxSafe;
        }

        private bool IsInUpdatingUpdatePanel()
        {
            bool updatingUpdatePanel = false;
            Control parent = Parent;

            // The walk stops at the form. A control placed directly in the form, or with no
            // UpdatePanel up to the root, counts as not updating.
            if (!(parent is System.Web.UI.HtmlControls.HtmlForm))
            {
                do
                {
                    if (parent is System.Web.UI.UpdatePanel)
                    {
                        updatingUpdatePanel = (parent as System.Web.UI.UpdatePanel).IsInPartialRendering;
                    }

                    // A null parent ends the walk for controls not under a form, which would
                    // otherwise throw on the next parent lookup.
                    if (updatingUpdatePanel || parent == null)
                    {
                        break;
                    }

                    parent = parent.Parent;
                }
                while (!(parent is System.Web.UI.HtmlControls.HtmlForm));
            }

            return updatingUpdatePanel;
        }

        /// <summary>
        /// Register abstract.
        /// </summary>
        protected virtual void Register()
        {
            throw new NotImplementedException("RegistrationControlBase: Register() is not implemented");
        }
    }
}

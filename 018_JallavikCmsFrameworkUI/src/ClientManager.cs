namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Web;
    using System.Web.UI;

    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    /// Tracks the identifiers of registered client resources across asynchronous postbacks.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class ClientManager
    {
        #region Constants

        /// <summary>
        /// Used to identify the server client manager.
        /// </summary>
        private const string ClientManagerCacheKey = "urn:Jallavik.Cms.Framework.UI.Clientmanager";

        /// <summary>
        /// Used to identify the client manager.
        /// </summary>
        private const string ClientManagerID = "JallavikClientManager";

        #endregion

        /// <summary>
        /// The identifiers of the registered resources.
        /// </summary>
        internal List<string> Keys;

        #region Static Methods

        /// <summary>
        /// This method is being used to synchronize the ClientManager. 
        /// </summary>
        /// <param name="control">A <see cref="System.Web.UI.Control"/> instance.</param>
        /// <returns><see cref="ClientManager"/></returns>
        internal static ClientManager GetInstance(Control control)
        {
            // Stays null when no CMS context is valid, so callers receive null both for an invalid
            // context and for a missing page.
            ClientManager result = null;
            ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
            if (cmsContextService.IsContextValid)
            {
                if (control == null || control.Page == null)
                {
                    return null;
                }

                // Check if it's been registered already
                result = HttpContext.Current.Items[ClientManagerCacheKey] as ClientManager;

                // otherwise create it
                if (result == null)
                {
                    result = new ClientManager();
                    // The handler is attached only when the instance is first created for this
                    // request, so the hidden field is registered once per request.
                    control.Page.SaveStateComplete += new EventHandler(Page_SaveStateComplete);

                    // Keys posted back are read only on asynchronous postbacks; a full request
                    // starts with an empty list.
                    if (RegisterUtilities.IsAjax(control))
                    {
                        if (!string.IsNullOrEmpty(HttpContext.Current.Request.Form[ClientManagerID]))
                        {
                            string values = HttpContext.Current.Request.Form[ClientManagerID];
                            // Non-numeric entries in the posted list are dropped, so an input like
                            // "12,abc,7" yields the keys 12 and 7.
                            result.Keys = new System.Collections.Generic.List<string>(values.Split(',').Where(t => ClientManager.isNumeric(t)));
                        }
                    }
                }

                // always re-write
                HttpContext.Current.Items[ClientManagerCacheKey] = result;
            }

            return result;
        }

        /// <summary>
        /// Handles the <see cref="System.Web.UI.Page.SaveStateComplete"/> event of the <see cref="System.Web.UI.Page"/> instance.
        /// </summary>
        /// <param name="sender">The <see cref="System.Web.UI.Page"/> instance.</param>
        /// <param name="e">A <see cref="System.EventArgs"/> instance.</param>
        private static void Page_SaveStateComplete(object sender, EventArgs e)
        {
            Page page = sender as Page;
            // Reads the per-request instance from the items store rather than through a captured
            // instance, so it sees every key added during the request.
            ClientManager result = HttpContext.Current.Items[ClientManagerCacheKey] as ClientManager;

            if (result != null)
            {
                // set the collection as the hidden field
                ScriptManager.RegisterHiddenField(page, ClientManagerID, string.Join(",", result.Keys.Where(t => ClientManager.isNumeric(t)).ToArray()));
            }
        }
        
        #endregion

        #region Private members

        /// <summary>
        /// Initializes a new instance of the <see cref="ClientManager"/> class.
        /// </summary>
        /// <remarks>This is kept private so that there can only be one instance constructed without using the singleton.</remarks>
        private ClientManager()
        {
            Keys = new List<string>();
        }

        /// <summary>
        /// Adds the specified id.
        /// </summary>
        /// <param name="id">The id.</param>
        public void Add(string id)
        {
            // Ids that do not parse as a long are ignored, which keeps the hidden field limited to
            // numbers.
            if (ClientManager.isNumeric(id))
            {
                string clientManagerKey = ClientManagerCacheKey;
                // Keys are added to the instance in the request items store, not to this one; this
                // throws if GetInstance has not stored an instance for the request.
                ClientManager current = HttpContext.Current.Items[clientManagerKey] as ClientManager;
                current.Keys.Add(id);
            }
        }

        /// <summary>
        /// Determines if the test parameters is a valid number.
        /// </summary>
        /// <param name="test">The test.</param>
        /// <returns></returns>
        private static bool isNumeric(string test)
        {
            long i; 
            return long.TryParse(test, out i);
        }

        #endregion
    }
}

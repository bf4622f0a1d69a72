/*
 * Keeps one holder control per parent for controls added during a page callback. GetInstance finds
 * the holder by an ID built from the parent's UniqueID plus a fixed suffix, and creates and adds
 * it on first use. GetCurrent only looks it up and returns null when none exists, so rendering
 * code can skip it.
 */
namespace Jallavik.Cms.Framework.UI
{
    using System.ComponentModel;

    using System.Web;
    using System.Web.UI;

    [ToolboxItem(false)]
    internal sealed class AjaxCallbackContainer : Control
    {
        #region Constants
        /// <summary>
        /// Suffix of the ID of the container that holds controls added during a callback
        /// </summary>
        private const string AjaxCallbackContainerID = "JallavikAjaxCallbackContainer";
        #endregion

        #region Ctor
        /// <summary>
        /// Private, so instances come only from GetInstance, which also assigns the derived ID.
        /// </summary>
        private AjaxCallbackContainer()
        {
            EnableViewState = false;
            EnableTheming = false;
        }
        #endregion

        #region Methods

        internal static AjaxCallbackContainer GetCurrent(Control control)
        {
            // For example, parent UniqueID "ctl00$Main" gives
            // "ctl00$MainJallavikAjaxCallbackContainer". GetInstance uses the same string, so both
            // methods resolve the same control.
            string containerId = control.UniqueID + AjaxCallbackContainerID;
            AjaxCallbackContainer container = RegisterUtilities.FindControl(control, containerId) as AjaxCallbackContainer;

            return container;
        }

        internal static AjaxCallbackContainer GetInstance(Control control)
        {
            AjaxCallbackContainer container = GetCurrent(control);

            if (container == null)
            {
                container = new AjaxCallbackContainer();
                container.ID = control.UniqueID + AjaxCallbackContainerID;
                // The holder becomes a child of the given control, so a later GetCurrent on that
                // control finds it.
                control.Controls.Add(container);
            }

            return container;
        }
        #endregion

    }
}

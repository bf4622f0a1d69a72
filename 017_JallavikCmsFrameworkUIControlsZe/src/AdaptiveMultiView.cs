/*
 * Chooses which child AdaptiveView the MultiView shows, once during OnInit, from the current
 * user's device profiles and breakpoint taken from UserContext. The rules are tried in a fixed
 * priority. First is a DeviceGroup view matching the earliest eligible device. Next is a
 * Breakpoint view matching the breakpoint Id, then a view tied to the fallback device, and last
 * the first view flagged IsDefaultView. The first rule that matches sets ActiveViewIndex and ends
 * the method; if none match, ActiveViewIndex keeps its existing value.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    using Jallavik.Cms;
    using Jallavik.Cms.Device;
    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo;

    /// <summary>
    ///     Represents a resizable MultiView container.
    /// </summary>
    [ToolboxData("<{0}:AdaptiveMultiView runat=\"server\"></{0}:AdaptiveMultiView>")]
    [ParseChildren(typeof(AdaptiveView))]
    [Designer(typeof(ZenteToControlDesigner))]
    [ToolboxBitmap(typeof(GridView), "Resources.Jallavik.bmp")]
    public class AdaptiveMultiView : MultiView
    {
        #region Properties

        /// <summary>
        /// Rebuilds a new list from Views on every read, so each loop in OnInit walks the
        /// collection again; Cast throws InvalidCastException if any view is not an AdaptiveView,
        /// and ParseChildren limits markup children to that type.
        /// </summary>
        private List<AdaptiveView> AdaptiveViews
        {
            get
            {
                return Views.Cast<AdaptiveView>().ToList();
            }
        }

        public override ViewCollection Views
        {
            get
            {
                return base.Views;
            }
        }

        #endregion

        #region Event Handlers

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            // In design mode no view is chosen, so ActiveViewIndex stays as set in markup.
            if (this.DesignMode)
            {
                return;
            }

            if (AdaptiveViews != null)
            {
                int? fallbackView = null;

                var deviceProfiles = UserContext.GetCurrentUserDevice();
                if (deviceProfiles != null && deviceProfiles.Count > 0)
                {
                    // Devices with a negative Order are skipped and the rest are taken in
                    // ascending Order: with Orders 2, 0 and -1, the device with 0 is tried first,
                    // then 2, and -1 never.
                    foreach (CmsDeviceConfigurationData device in deviceProfiles.Where(device => device.Order >= 0).OrderBy(device => device.Order))
                    {
						foreach (AdaptiveView adaptiveView in AdaptiveViews)
						{
							if (adaptiveView.GroupId == device.Id)
							{
								// Spaces are removed before comparing with the FALLBACK enum name,
								// and GroupType is not checked here; a later match overwrites
								// fallbackView, so the last matching view is kept.
								if (device.Name.Replace(" ", "") == Cms.Common.EkEnumeration.DefaultDeviceModels.FALLBACK.ToString())
								{
									fallbackView = Views.IndexOf(adaptiveView);
								}
								else if (adaptiveView.GroupType == AdaptiveViewGroupType.DeviceGroup)
								{
									ActiveViewIndex = Views.IndexOf(adaptiveView);
									return;
								}
							}
						}
                    }
                }

                var breakpoint = UserContext.GetCurrentUserDeviceBreakpoints();
                // Evaluate the view groups against the device breakpoints.
                if (breakpoint != null)
                {
                    foreach (AdaptiveView adaptiveView in AdaptiveViews)
                    {
                        // Only the first Breakpoint view whose GroupId equals the breakpoint's Id
                        // is chosen.
                        if (adaptiveView.GroupType == AdaptiveViewGroupType.Breakpoint && adaptiveView.GroupId == breakpoint.Id)
                        {
                            ActiveViewIndex = Views.IndexOf(adaptiveView);
                            return;
                        }
                    }
                }

                if (fallbackView.HasValue)
                {
                    ActiveViewIndex = fallbackView.Value;
                    return;
                }

                // Last resort; if no view is flagged IsDefaultView, ActiveViewIndex is left
                // untouched.
                foreach (AdaptiveView adaptiveView in AdaptiveViews)
                {
                    if (adaptiveView.IsDefaultView)
                    {
                        ActiveViewIndex = Views.IndexOf(adaptiveView);
                        return;
                    }
                }
            }
        }

        #endregion
    }
}

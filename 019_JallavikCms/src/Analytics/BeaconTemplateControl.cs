using Jallavik.Cms.Common;
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
namespace Jallavik.Cms.Analytics
{
    /// <summary>
    /// Control for requiring Jallavik analytics ready signal code (also known as Beacon) on your page.
    /// </summary>
    [Serializable]
    public class BeaconTemplateControl : UserControl
    {
        /// <summary>
        /// Default blank constructor for this type.
        /// </summary>
        public BeaconTemplateControl()
            : base()
        {
        }
        /// <summary>
        /// Constructor for this type which saves analytics user account value to property <see cref="BeaconTemplateControl.UserAccount" />.
        /// </summary>
        /// <param name="useraccount"></param>
        public BeaconTemplateControl(string useraccount)
            : this()
        {
            // The value is only stored here; no markup is produced by this control itself.
            UserAccount = useraccount;
        }

        /// <summary>
        /// The user account value for Jallavik analytics / Beacon.
        /// </summary>
        public string UserAccount { get; set; }
    }
}

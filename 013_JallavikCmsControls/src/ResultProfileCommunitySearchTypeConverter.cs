/*
 * Offers four fixed strings as the standard values of a type converter, which a property grid
 * shows as a drop-down list: full, nonprivate, nonprivate-authenticated and none. All other
 * conversion behavior comes from the DynamicParameterTypeConverter base.
 */
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using Jallavik.Cms;
using Jallavik.Cms.Community;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Framework.Community;



namespace Jallavik.Cms.Controls
{
    internal class ResultProfileCommunitySearchTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues (ITypeDescriptorContext context)
        {
            // The array order is the order in which the choices are listed; a new option must be
            // added here to be offered.
            return new TypeConverter.StandardValuesCollection (new string[] { "full", "nonprivate", "nonprivate-authenticated", "none" });
        }
    }
}

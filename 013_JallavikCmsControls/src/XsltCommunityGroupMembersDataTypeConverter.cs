using System.ComponentModel;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using Jallavik.Cms;
using Jallavik.Cms.API;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Supplies the standard XSLT choices for displaying the members of a community group.
    /// </summary>
    internal class XsltCommunityGroupMembersDataTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// This method is required by the TypeConverter class.
        /// </summary>
        /// <param name="context">This parameter is not used. Provides a format context for the control.</param>
        /// <returns>A collection of standard values for the data type. </returns>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The designer drop-down offers exactly these two entries, in this order. "(Path To
            // Custom Xslt)" is a prompt for the user to replace with their own stylesheet path,
            // while "ListMembersTable" selects the built-in table layout; the context is never
            // consulted.
            return new StandardValuesCollection(
                new string[]
                {
                    "ListMembersTable"
                    ,"(Path To Custom Xslt)"
                }
            );
        }
    }
}

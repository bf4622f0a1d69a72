/*
 * Two type converters each return a fixed two-entry list of suggested values, one for a style
 * sheet file and one for an XSLT file.
 */
using System.ComponentModel;
using System.Web;
using System.Web.Caching;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.UI.CommonUI;
using Jallavik.Cms.Security;

namespace Jallavik.Cms.Controls
{
    #region OutputType
    /// <summary>
    /// Lists the style sheet choices for the my account control.
    /// </summary>
    internal class MyAccountCssTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// The context argument is ignored, so every caller gets the same list.
        /// </summary>
        public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // A list of a file name followed by a parenthesised entry that stands for a custom
            // path rather than naming a file.
            return new StandardValuesCollection(new[] { "MyAccount.css", "(Path To Custom CSS)" });
        }
    }

    /// <summary>
    /// Lists the XSLT choices for the my account control.
    /// </summary>
    internal class XsltMyAccountTypeConverter : DynamicParameterTypeConverter
    {
        public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
        {
            // This follows the same pattern as the style sheet list, with an XSLT file name first
            // and a custom-path entry second.
            return new StandardValuesCollection(new[] { "MyAccount.xsl", "(Path To Custom Xslt)" });
        }
    }
    #endregion OutputType
}

/*
 * Offers one fixed list of three strings as the standard values for a property, by overriding the
 * standard-values lookup of its base converter.
 */
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;
using System.Drawing.Design;
using System.Web.UI.Design;
using System.Collections.Generic;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms;
using Jallavik.Cms.UI.CommonUI;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Content;
using Jallavik.Cms.Organization;
using System.Web.Compilation;
using System.Web.Configuration;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Content;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Cms.Controls
{
    using API = Jallavik.Cms.API;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
    using Pair = KeyValuePair<string, string>;

    #region XsltMessagingTypeConverter

    /// <summary>
    /// Only the standard-value list is replaced; all other behaviour comes from
    /// DynamicParameterTypeConverter.
    /// </summary>
    class XsltMessagingTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
        {
            // The context is ignored, so every call returns a new collection with the same three
            // entries in this order.
            return new StandardValuesCollection(new[] { "Basic Messaging", "messaging.xsl", "(Path To Custom Xslt)" });
        }
    }
    #endregion
}

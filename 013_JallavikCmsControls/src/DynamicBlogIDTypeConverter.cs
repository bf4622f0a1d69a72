#region using

using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel.Design;
using System.ComponentModel;

#endregion
namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Defines a DynamicBlogIDTypeConverter
    /// </summary>
    internal class DynamicBlogIDTypeConverter : DynamicParameterTypeConverter
    {
        #region public
        /// <summary>
        /// Gets the standard values better on the given context
        /// </summary>
        /// <param name="context">Description of context</param>
        /// <returns>Returns a e StandardValuesCollection</returns>
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) 
        {
            // The first entry means "use the default ID". The other entry is the offered query
            // parameter name.
            return new StandardValuesCollection(new string[] { "None - Use Default", "blogid" });
        }
        #endregion
    }
}

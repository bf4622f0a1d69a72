using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Names one data item field through DataField. It is declared as a child element in markup.
    /// </summary>
    [Browsable(false)]
    [ToolboxItem(false)]
    [ParseChildren(true)]
    [Designer(typeof(ZenteToControlDesigner))]
    public class KeyField
    {
        /// <summary>
        /// Sets or retrieves the name of the underlying field property 
        /// this is used to set the value of another grid view column
        /// </summary>
        public string DataField { get; set; }
    }
}

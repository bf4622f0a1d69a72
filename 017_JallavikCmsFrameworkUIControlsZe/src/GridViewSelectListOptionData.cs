using System.ComponentModel;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Where a SelectListField finds each row's options: the row's field holding the option list
    /// and the option fields giving each option's text and value.
    /// </summary>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewSelectListOptionData : GridViewStyle
    {
        [Category("ZenteTo")]
        public string DataField { get; set; }

        [Category("ZenteTo")]
        public string OptionTextDataField { get; set; }

        [Category("ZenteTo")]
        public string OptionValueDataField { get; set; }
    }
}

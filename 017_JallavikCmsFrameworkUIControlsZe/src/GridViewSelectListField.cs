using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
  
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// The EventArgs raised when the selected option of a select list changes.
    /// </summary>
    public class GridViewSelectedIndexChangedEventArgs : EventArgs
    {
        /// <summary>
        /// The ID associated with the column.
        /// </summary>
        public String ColumnId { get; set; }

        /// <summary>
        /// The dirty field holding the original and changed state of the select list.
        /// </summary>
        public GridViewDirtyField DirtyField { get; set; }
    }

    /// <summary>
    /// The EventArgs for GridViewSelectListField DataControlField of the ZenteToGridView object.
    /// </summary>
    /// <seealso cref="GridViewDataControlFieldEventArgs"/>
    public class GridViewSelectListFieldEventArgs : GridViewDataControlFieldEventArgs
    {
        /// <summary>
        /// A collection of select options in JSON.  Use the
        /// Serializer.Serializer to convert the collection of 
        /// objects into a JSON object which is supported by the 
        /// DropDownJSON widget.
        /// </summary>
        public object Options { get; set; }
        /// <summary>
        /// The display value of the selection option.
        /// </summary>
        public String OptionTextDataField { get; set; }
        /// <summary>
        /// The value of the selection option.
        /// </summary>
        public String OptionValueDataField { get; set; }

        /// <summary>
        /// The current value of the selected option.
        /// </summary>
        public String SelectedOptionValue { get; set; }
    }
}

/*
 * Adds drop-down sizing and layout settings to the button tool and appends them after the button's
 * own attributes in both written forms.
 */
using System.Xml;
using System.Web.UI;
using System.Web.UI.WebControls;


namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public class ToolbarDropDownBase : ToolbarButton
	{
		/// <summary>
		/// Both sizes default to 100 pixels; Unit.ToString writes them back as "100px".
		/// </summary>
		private Unit _dropDownWidth = new Unit("100px");
		private Unit _dropDownHeight = new Unit("100px");
		private int	_itemsPerRow = 1;

		public int ItemsPerRow
		{
			get
			{
				return _itemsPerRow;
			}
			set
			{
				_itemsPerRow = value;
			}
		}

		public Unit DropDownWidth
		{
			get
			{
				return _dropDownWidth;
			}
			set
			{
				_dropDownWidth = value;
			}
		}

		public Unit DropDownHeight
		{
			get
			{
				return _dropDownHeight;
			}
			set
			{
				_dropDownHeight = value;
			}
		}

		protected ToolbarDropDownBase (string type, string commandName, bool isEnabled, bool isVisible) : base(type, commandName, isEnabled, isVisible) 
		{
			// Drop-downs start with the icon hidden; a caller can turn it on again through
			// ShowIcon unless the command name forces it off.
			ShowIcon = false;
		}

		internal override void WriteAttributes(XmlWriter writer)
		{
			base.WriteAttributes(writer);
			writer.WriteAttributeString("itemsPerRow", ItemsPerRow.ToString());
			writer.WriteAttributeString("dropDownWidth", DropDownWidth.ToString());
			writer.WriteAttributeString("dropDownHeight", DropDownHeight.ToString());
		}

		internal override void WriteAttributes(JavaScriptWriter writer)
		{
			base.WriteAttributes(writer);
			WriteAttribute(writer, ItemsPerRow);
			WriteAttribute(writer, DropDownWidth.ToString());
			WriteAttribute(writer, DropDownHeight.ToString());
		}
	}
}

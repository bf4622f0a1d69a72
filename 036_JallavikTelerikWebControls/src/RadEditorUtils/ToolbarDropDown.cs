using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Drop-down (type "D") with a list of items.
	/// </summary>
	public class ToolbarDropDown : ToolbarDropDownBase
	{
		private ListItemCollection _items = new ListItemCollection();

		public ListItemCollection Items
		{
			get
			{
				return _items;
			}
		}
	
		/// <summary>
		/// Constructor which allows the developer to specify the commandname and enabled state 
		/// of the drop down toolbar.
		/// </summary>
		/// <param name="commandName">The command associated with this drop down.</param>
		/// <param name="isEnabled">If false, this drop down will not be rendered.</param>
		public ToolbarDropDown(string commandName, bool isEnabled, bool isVisible) : base("D", commandName, isEnabled, isVisible)
		{
            
		}

		/// <summary>
		/// Constructor which allows the developer to specify the commandname and enabled state
		/// of the drop down toolbar.
		/// </summary>
		/// <param name="commandName">The command associated with this drop down button.</param>
		public ToolbarDropDown(string commandName, bool isEnabled) : this(commandName, isEnabled, true) {}

		/// <summary>
		/// Constructor which allows the developer to specify the commandname 
		/// of the drop down toolbar. (sets the IsEnabled to True)
		/// </summary>
		/// <param name="commandName">The command associated with this drop down.</param>
		public ToolbarDropDown(string commandName) : this(commandName, true, true) {}

		internal override void WriteAttributes(XmlWriter writer)
		{
			base.WriteAttributes(writer);
			_items.WriteTo(writer);
		}

		internal override void WriteAttributes(JavaScriptWriter writer)
		{
			base.WriteAttributes(writer);
			WriteItems(writer);
		}

		private void WriteItems(JavaScriptWriter writer)
		{
			// When there are no items, no element is written at all, so the client sees one field
			// fewer, not an empty array.
			if ( _items.Count == 0 ) return;

			WriteStartElement(writer);
			for ( int i = 0; i < _items.Count; ++i )
			{
				WriteItem(writer, _items[i]);
				// Each item's closing bracket clears the flag, so it is set again to put a comma
				// before the next item.
				needSeparator = true;
			}
			WriteEndElement(writer);
		}

		private void WriteItem(JavaScriptWriter writer, ListItem item)
		{
			// A null item is skipped, but the flag is still set, which can leave a doubled comma.
			if ( item == null ) return;

			WriteStartElement(writer);
			WriteAttribute(writer, item.Value);
			WriteAttribute(writer, item.Text);
			// The icon path goes through FixPath the same way IconUrl does in WriteAttributePath.
			WriteAttribute(writer, Utility.FixPath(item.IconUrl));
			WriteEndElement(writer);
		}
	}
}

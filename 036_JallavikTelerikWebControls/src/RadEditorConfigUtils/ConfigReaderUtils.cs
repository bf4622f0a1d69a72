
/*
 * Converts a configuration string to an EditorStripFormattingOptions value, ignoring case; names
 * that match no member make Enum.Parse throw.
 */
namespace Jallavik.Telerik.WebControls.RadEditorConfigUtils
{
	
	class ConfigReaderUtils
	{
		public static EditorStripFormattingOptions GetStripFormattingOptionsFromString(string name)
		{
			return (EditorStripFormattingOptions)System.Enum.Parse(typeof(EditorStripFormattingOptions), name, true);
		}
	}
}

/*
 * Turns the editor's settings into a block of JavaScript assignments, with one global variable per
 * kind of setting. WriteTo wraps the caller's StringBuilder in a JavaScriptWriter and calls the
 * Write* methods in a fixed order. Each writes "<global> = <value>;" plus a newline, and the
 * global's name joins a short prefix to the editor's ClientID. String lists and key/value lists
 * become array literals here; the other settings render themselves through their own WriteTo
 * methods.
 */
using System.Collections.Specialized;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	class JavaScriptSerializer
	{
		/// <summary>
		/// The editor supplies the ClientID used in every global name and the fields holding every
		/// value that is written.
		/// </summary>
		RadEditor _editor;

		internal JavaScriptSerializer(RadEditor editor)
		{
			_editor = editor;
		}
		internal string LinksClientName
		{
			get { return ConvertClientName("X1"); }
		}
		internal string ToolbarsClientName
		{
			get { return ConvertClientName("X2"); }
		}
		internal string ModulesClientName
		{
			get { return ConvertClientName("X3"); }
		}
		internal string ColorsClientName
		{
			get { return ConvertClientName("X4"); }
		}
		internal string ParagraphsClientName
		{
			get { return ConvertClientName("X5"); }
		}
		internal string SymbolsClientName
		{
			get { return ConvertClientName("X6"); }
		}
		internal string FontNamesClientName
		{
			get { return ConvertClientName("X7"); }
		}
		internal string FontSizesClientName
		{
			get { return ConvertClientName("X8"); }
		}
		internal string RealFontSizesClientName
		{
			get { return ConvertClientName("X13"); }
		}
		internal string CssClassesClientName
		{
			get { return ConvertClientName("X9"); }
		}
		internal string DialogParametersClientName
		{
			get { return ConvertClientName("X10"); }
		}
		internal string LanguagesClientName
		{
			get { return ConvertClientName("X11"); }
		}
		internal string ContextMenusClientName
		{
			get { return ConvertClientName("X12"); }
		}
		/// <summary>
		/// Indexing the window object makes the name a global even when the ID is not a plain
		/// identifier. For example, prefix "X1" with ClientID "Editor1" gives window["X1Editor1"],
		/// so several editors on one page get separate globals.
		/// </summary>
		private string ConvertClientName(string clientNamePrefix)
		{
			return string.Format(@"window[""{0}{1}""]", clientNamePrefix, _editor.ClientID);
		}

		/// <summary>
		/// Appends all thirteen assignments after whatever the builder already holds; nothing is
		/// cleared.
		/// </summary>
		internal void WriteTo(System.Text.StringBuilder textWriter)
		{
			JavaScriptWriter writer = new JavaScriptWriter(textWriter);
			WriteLinks(LinksClientName, writer);
			WriteToolbars(ToolbarsClientName, writer);
			WriteModules(ModulesClientName, writer);
			WriteColors(ColorsClientName, writer);
			WriteParagraphs(ParagraphsClientName, writer);
			WriteSymbols(SymbolsClientName, writer);
			WriteFontNames(FontNamesClientName, writer);
			WriteFontSizes(FontSizesClientName, writer);
			WriteRealFontSizes(RealFontSizesClientName, writer);
			WriteClasses(CssClassesClientName, writer);
			WriteDialogParameters(DialogParametersClientName, writer);
			WriteLanguages(LanguagesClientName, writer);
			WriteContextMenus(ContextMenusClientName, writer);
		}

		private void WriteLinks(string variableName, JavaScriptWriter writer)
		{
			// The name goes through the escaping Write overload, but its double quotes survive
			// because only backslashes, single quotes and line breaks are escaped.
			writer.Write("{0} = ", variableName);
			_editor._rootLink.WriteTo(writer);
			writer.WriteLine(";");
		}

		private void WriteToolbars(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			_editor._toolbars.WriteTo(writer);
			writer.WriteLine(";");
		}

		private void WriteModules(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			_editor._modules.WriteTo(writer);
			writer.WriteLine(";");
		}

		private void WriteColors(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			Write(_editor._colors, writer);
			writer.WriteLine(";");
		}

		private void WriteParagraphs(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			Write(_editor._paragraphs, writer);
			writer.WriteLine(";");
		}

		private void WriteSymbols(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			_editor._symbols.WriteTo(writer);
			writer.WriteLine(";");
		}

		private void WriteFontNames(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			Write(_editor._fontNames, writer);
			writer.WriteLine(";");
		}

		private void WriteFontSizes(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			_editor._fontSizes.WriteTo(writer);
			writer.WriteLine(";");
		}

		private void WriteRealFontSizes(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			Write(_editor._realFontSizes, writer);
			writer.WriteLine(";");
		}
		private void WriteClasses(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			Write(_editor._cssClasses, writer);
			writer.WriteLine(";");
		}
		private void WriteSnippets(string variableName, JavaScriptWriter writer)
		{
		}
		private void WriteDialogParameters(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			_editor._dialogParameters.WriteTo(writer);
			writer.WriteLine(";");
		}
		private void WriteLanguages(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			Write(_editor._languages, writer);
			writer.WriteLine(";");
		}
		private void WriteContextMenus(string variableName, JavaScriptWriter writer)
		{
			writer.Write("{0} = ", variableName);
			_editor._contextMenus.WriteTo(writer);
			writer.WriteLine(";");
		}

		/// <summary>
		/// Renders a string list as a single-quoted array, with commas only between items. For
		/// example, "a","b" gives ['a','b'], and an empty list gives []. JavaScriptWriter escapes
		/// each item, so a quote or line break stays inside its literal. A null item becomes ''.
		/// </summary>
		private void Write(StringCollection collection, JavaScriptWriter writer)
		{
			writer.Write("[");
			for (int i = 0; i < collection.Count; i++)
			{
				if (i > 0)
				{
					writer.Write(",");
				}
				writer.Write("'{0}'", collection[i]);
			}
			writer.Write("]");
		}

		/// <summary>
		/// Renders pairs as an array of two-item arrays. For example, (k1,v1),(k2,v2) gives
		/// [['k1','v1'],['k2','v2']]. The anyWritten flag puts a comma before every pair except the
		/// first, and an empty collection gives [].
		/// </summary>
		private void Write(KeyValueCollection collection, JavaScriptWriter writer)
		{
			writer.Write("[");
			bool anyWritten = false;
			for (int i = 0; i < collection.Count; i++)
			{
				if (anyWritten)
					writer.Write(",");
				writer.Write("['{0}','{1}']", collection[i].Key, collection[i].Value);
				anyWritten = true;
			}
			writer.Write("]");
		}
	}
}

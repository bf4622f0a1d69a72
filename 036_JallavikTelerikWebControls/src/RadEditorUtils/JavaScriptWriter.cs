/*
 * Appends script text to a StringBuilder. The single-argument Write and WriteLine append text
 * unchanged, while the format overload first escapes string arguments for single-quoted JavaScript
 * literals.
 */
using System;
using System.Text;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	class JavaScriptWriter
	{
		StringBuilder _writer;

		internal JavaScriptWriter(StringBuilder writer)
		{
			_writer = writer;
		}

		internal void Write(string value)
		{
			_writer.Append(value);
		}

		internal void Write(string format, params object[] args)
		{
			for (int i = 0; i < args.Length; i++)
			{
				if ((args[i] != null) && (args[i] is string))
				{
					// Backslashes are doubled first, so the backslashes added for quotes and line
					// breaks are not doubled again. For example, it's becomes it\'s.
					args[i] = ((string)args[i]).Replace(@"\", @"\\").Replace("'", @"\'").Replace("\r", @"\r").Replace("\n", @"\n");
				}
			}
			_writer.AppendFormat(format, args);
		}

		internal void WriteLine(string value)
		{
			_writer.Append(value + System.Environment.NewLine);
		}
	}
}

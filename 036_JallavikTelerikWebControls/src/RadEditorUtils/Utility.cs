using System;
using System.Web;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	internal class Utility
	{
		/// <summary>
		/// Makes a path usable by the browser: "~/x" becomes the application's virtual path plus
		/// "x" ("/x" outside a web application); null becomes empty; other paths stay as they are.
		/// </summary>
		internal static string FixPath(string path)
		{
			if (path == null)
			{
				return String.Empty;
			}
			if (path.StartsWith("~/") || path == "~")
			{
				string appPath = HttpRuntime.AppDomainAppVirtualPath ?? "/";
				return (appPath.EndsWith("/") ? appPath : appPath + "/") + path.Substring(Math.Min(2, path.Length));
			}
			return path;
		}
	}
}

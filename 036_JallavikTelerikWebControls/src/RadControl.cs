using System;
using System.IO;
using System.Reflection;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Telerik.WebControls.RadEditorUtils;

namespace Jallavik.Telerik.RadEditorUtils
{
	/// <summary>
	/// Base of the server controls whose client files (scripts, skins, localization) sit in the
	/// RadControls folder of the web application.
	/// </summary>
	public abstract class RadControl : WebControl
	{
		protected RadControl() : base(HtmlTextWriterTag.Div)
		{
		}

		/// <summary>
		/// The RadControls folder, "~/RadControls/" unless set.
		/// </summary>
		public virtual string RadControlsDir
		{
			get { return EndWithSlash((string)ViewState["RadControlsDir"] ?? "~/RadControls/"); }
			set { ViewState["RadControlsDir"] = value; }
		}

		/// <summary>
		/// "a" gives "a/"; a path that ends with "/" or "\" is returned as it is.
		/// </summary>
		public static string EndWithSlash(string path)
		{
			if (path.EndsWith("/") || path.EndsWith("\\"))
			{
				return path;
			}
			return path + "/";
		}

		/// <summary>
		/// Maps a virtual path of the site to a file path.
		/// </summary>
		internal abstract string MapPath(string url);

		/// <summary>
		/// Throws RadControlsDirNotFoundException when the RadControls folder does not exist, as the
		/// control cannot work without its client files. Not checked in the designer.
		/// </summary>
		internal void CheckRadControlsExistance()
		{
			if (DesignMode)
			{
				return;
			}
			if (!Directory.Exists(MapPath(RadControlsDir)))
			{
				throw new RadControlsDirNotFoundException();
			}
		}

		/// <summary>
		/// Writes an HTML comment naming the control and its assembly's version.
		/// </summary>
		internal void RenderVersionStamp(HtmlTextWriter writer)
		{
			writer.Write("<!-- {0} {1} -->", GetType().Name, typeof(RadControl).Assembly.GetName().Version);
		}
	}
}

using System.Web.UI;

namespace Jallavik.Cms.API
{
	/// <summary>
	/// Registers script files and blocks with a control's page. Its callers are the editor (this
	/// part) and the CMS controls (013), which reference this part.
	/// </summary>
	public class JS
	{
		/// <summary>
		/// Registers the script file at url once per page under key; a second registration under
		/// the same key is ignored.
		/// </summary>
		public static void RegisterJSInclude(Control control, string url, string key)
		{
			control.Page.ClientScript.RegisterClientScriptInclude(typeof(JS), key, url);
		}
	}
}

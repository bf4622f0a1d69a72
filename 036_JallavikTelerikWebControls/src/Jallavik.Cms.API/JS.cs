using System.Configuration;
using System.Web;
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
		/// The work area's scripts that the controls register by name; each is the file
		/// java/&lt;name in lower case&gt;.js under the work area (ek_sitePath + ek_appPath).
		/// </summary>
		public enum ManagedScript
		{
			EB_COOKIE, JallavikAutoCompleteJS, JallavikCFormsJS, JallavikClientMessagingJS, JallavikClientScriptInclude,
			JallavikCommerceCartJS, JallavikCommerceMyAccount, JallavikCommerceProductCategorySearchJs,
			JallavikCommerceProductSearchHoverJs, JallavikCommerceProductSearchJs, JallavikCommonJS,
			JallavikCommunityDocumentsJS, JallavikCommunityJS, JallavikCoreJS, JallavikDMSMenuJS, JallavikDiscussionBoardJS,
			JallavikDynamicLoaderJs, JallavikECommerceProductJS, JallavikEditLauncherJS, JallavikHoverIntent, JallavikInlineEditJs,
			JallavikJFunctJS, JallavikJFunctionsJS, JallavikJQueryJS, JallavikJQueryUIJS, JallavikJS, JallavikJS33, JallavikJSON,
			JallavikJqueryCookieJS, JallavikJqueryJS, JallavikJqueryUiJs, JallavikMarkupJS, JallavikModalJS,
			JallavikQuirksmodeScript, JallavikScrollToJS, JallavikSiteJS, JallavikSmartFormJS, JallavikSpinnerJS,
			JallavikStructuresJs, JallavikTaxonomySearchJS, JallavikThickBoxJS, JallavikThickboxJS, JallavikToolBarRollJS,
			JallavikTooltipJS, JallavikTrackingBeaconJS, JallavikTrackingLibrariesJS, JallavikWorkareaJS, JallavikWorkareaTbDivJS,
			ZenteToCompositeJS, ZenteToCoreJS, ZenteToTabsJS, ekCheckoutControlScripts, ekCommerceControlScripts, ekJQueryUI,
			ekJSON2, ekJson, ekMetaScripts, jallavikFormJS, jallavikJS, jallavikJsonAjax, jallavik_jstree_min, jquery,
			p_jquery_FluidHeightClass, prettyPhoto
		}

		/// <summary>
		/// Registers the script file at url once per page under key; a second registration under
		/// the same key is ignored.
		/// </summary>
		public static void RegisterJSInclude(Control control, string url, string key)
		{
			control.Page.ClientScript.RegisterClientScriptInclude(typeof(JS), key, url);
		}

		/// <summary>Registers one of the work area's scripts once per page.</summary>
		public static void RegisterJSInclude(Control control, ManagedScript script)
		{
			RegisterJSInclude(control, ConfigurationManager.AppSettings["ek_sitePath"] + ConfigurationManager.AppSettings["ek_appPath"] + "java/" + script.ToString().ToLowerInvariant() + ".js", script.ToString());
		}

		public static void RegisterJS(Control control, string url, string key)
		{
			RegisterJSInclude(control, url, key);
		}

		public static void RegisterJS(Control control, ManagedScript script)
		{
			RegisterJSInclude(control, script);
		}

		/// <summary>Registers a script block once per page under key.</summary>
		public static void RegisterJSBlock(Control control, string script, string key)
		{
			control.Page.ClientScript.RegisterStartupScript(typeof(JS), key, script, true);
		}

		/// <summary>Escapes text for a JavaScript string literal in quotes.</summary>
		public static string Escape(string text)
		{
			return (text ?? string.Empty).Replace("\\", "\\\\").Replace("'", "\\'").Replace("\"", "\\\"").Replace("\r", "\\r").Replace("\n", "\\n");
		}

		/// <summary>Escapes text for a JavaScript string literal, markup characters encoded as well.</summary>
		public static string EscapeAndEncode(string text)
		{
			return HttpUtility.JavaScriptStringEncode(text ?? string.Empty);
		}
	}
}

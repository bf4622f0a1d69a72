/*
 * Supplies the fixed lists of choices a designer property grid can show for menu style sheets and
 * XSLT templates. Each converter overrides GetStandardValues and wraps a string array in a
 * StandardValuesCollection. The style converter also exposes its first entry as the default.
 */
using System.ComponentModel;
using System.IO;
using System.Web;
using System.Web.UI;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Controls
{
    #region Converters
    // The values for Styles are the reference names used by the CSS files in the
    // Themes folder.
    internal class StyleSheetMenuTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Placeholder entry, placed last in the style list, standing for a user-supplied CSS file
        /// name.
        /// </summary>
        private static string _customCss = "(Custom CSS Filename)";


        /// <summary>
        /// Order matters: GetDefaultStyle returns index 0, so moving entries changes the default
        /// style.
        /// </summary>
        private string[] _smartMenu_Styles = new string[]
		{
            "shuttermenu_workarea_vista.css",
            "shuttermenu_workarea.css",
            "shuttermenu_blue.css",
            "shuttermenu_blue_reflect.css",
            "shuttermenu_black_vista.css",
            "shuttermenu_black_static_vista.css",
            "shuttermenu_black_static_vista_horiz.css",
            "shuttermenu_gold_reflect.css",
            "shuttermenu_darkgold_reflect.css",
            "shuttermenu_gray.css",
            "shuttermenu_gray_reflect.css",
            "shuttermenu_green.css",
            "shuttermenu_green_reflect.css",
			"treemenuex.css",
			"treemenuex_images.css",
			"vert_popup_shuttermenu_workarea_vista.css",
			"vert_popupmenu_offset_workarea_vista.css",
			"vert_popupmenu_workarea_vista.css",
			"dropdown_right_workarea_vista.css",
			"horiz_dropdown_right_workarea_vista.css",
			_customCss
		};


        /// <summary>
        /// The context may be null; either way, each call wraps the same style array in a new
        /// collection.
        /// </summary>
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            Menu _currentControl;

            if (context != null)
            {
                _currentControl = context.Instance as Menu;
            }
            StandardValuesCollection svc = new StandardValuesCollection(_smartMenu_Styles);

            return (svc);
        }

        /// <summary>
        /// Returns "shuttermenu_workarea_vista.css" while that name stays first in the array.
        /// </summary>
        public string GetDefaultStyle()
        {
            return (_smartMenu_Styles[0]);
        }
    }

    internal class XsltMenuTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The last entry is a placeholder label, not a template name.
            StandardValuesCollection svc = new StandardValuesCollection(new string[]
			{
                "None - Databind Only",
				"SampleMenu",
				"TreeMenu",
				@"(Path To Custom Xslt)"
			});

            return (svc);
        }
    }
    #endregion
}

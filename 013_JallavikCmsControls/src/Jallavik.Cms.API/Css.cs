/*
 * Resolves a style sheet's URL and adds a link element for it to the page header. Each RegisterCss
 * overload fills in defaults and passes on to the one taking path, key and target. A
 * ManagedStyleSheet value becomes a path through its Description and the site and application path
 * settings, and its member name becomes the key. Keys kept in Page.Items stop a second link under
 * the same key within one request.
 */
namespace Jallavik.Cms.API
{
    using System.ComponentModel;
    using System.Configuration;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    /// <summary>
    /// Registers style sheets with a control's page header, once per page under a key. The
    /// work area's sheets are named by ManagedStyleSheet; each one's Description is its path under
    /// the work area.
    /// </summary>
    public class Css
    {
        /// <summary>
        /// Only IE7, IE8, IE7OrGreater and IE7OrLess get a conditional comment; All, Undefined and
        /// Standards all produce a plain link.
        /// </summary>
        public enum BrowserTarget
        {
            All,
            Undefined,
            Standards,
            IE7,
            IE8,
            IE7OrGreater,
            IE7OrLess
        }

        /// <summary>
        /// The member name is the registration key, so JallavikCSS and Both, or JallavikJQueryUICss
        /// and jQueryUiCss, are tracked apart although they share a path.
        /// </summary>
        public enum ManagedStyleSheet
        {
            [Description("csslib/jallavik.css")] JallavikCSS,
            [Description("csslib/jallavik.css")] Both,
            [Description("csslib/browser.css")] Browser,
            [Description("csslib/commerce/CurrencySelect.css")] CommerceCurrencySelect,
            [Description("csslib/community.css")] Community,
            [Description("csslib/communitysearch.css")] CommunitySearch,
            [Description("csslib/discussionboard.css")] DiscussionBoardCss,
            [Description("csslib/commerce/ProductList.css")] ECommerce_ProductList,
            [Description("csslib/commerce/ProductListFF.css")] ECommerce_ProductListFF,
            [Description("FrameworkUI/css/jallavik.tooltip.css")] FrameworkUITooltip,
            [Description("csslib/commerce/Cart.css")] JallavikCommerceCartCss,
            [Description("csslib/communitydocuments.css")] JallavikCommunityDocumentsCSS,
            [Description("csslib/jallavik.dmsmenu.css")] JallavikDmsMenuCss,
            [Description("csslib/jallavik.dmsmenu.ie.css")] JallavikDmsMenuCssOldIE,
            [Description("csslib/jquery.ui.css")] JallavikJQueryUICss,
            [Description("csslib/mastercontent.css")] JallavikMastercontentCss,
            [Description("csslib/messageboard.css")] JallavikMessageBoardCss,
            [Description("csslib/commerce/Product.css")] JallavikProductCss,
            [Description("csslib/box.css")] JallavikThickBoxCss,
            [Description("csslib/jallavik.toolbar.css")] JallavikToolbarCss,
            [Description("csslib/commerce/MyAccount.css")] MyAccount,
            [Description("csslib/commerce/OrderList.css")] OrderListCss,
            [Description("csslib/commerce/ProductSearch.css")] ProductSearchCss,
            [Description("csslib/commerce/Recommendation.css")] Recommendation,
            [Description("csslib/search.css")] Search,
            [Description("csslib/taxonomysearch.css")] TaxonomySearchCSS,
            [Description("csslib/tree.css")] Tree,
            [Description("csslib/treeview.css")] TreeView,
            [Description("csslib/ui.tabs.css")] UiTabs,
            [Description("csslib/zenteto.css")] ZenteToCss,
            [Description("csslib/accessibility.css")] cmsSiteDeveloperAccessibility,
            [Description("csslib/commerce/Base.css")] ecommerceBase,
            [Description("csslib/commerce/Checkout.css")] ecommerceCheckout,
            [Description("csslib/poll.css")] ekPollAdmin,
            [Description("csslib/ui.css")] ekUiCss,
            [Description("csslib/jquery.ui.css")] jQueryUiCss,
            [Description("csslib/jallavik.treeview.css")] jallavikTreeviewCss,
            [Description("csslib/map.css")] map,
            [Description("csslib/prettyPhoto.css")] prettyPhoto,
            [Description("csslib/reset.css")] reset
        }

        public static bool RegisterCss(Control control, ManagedStyleSheet sheet)
        {
            return RegisterCss(control, sheet, BrowserTarget.All);
        }

        public static bool RegisterCss(Control control, ManagedStyleSheet sheet, BrowserTarget target)
        {
            // Reads the member's Description by reflection; a value that is not a named member has
            // no field, so GetField returns null and the call throws.
            DescriptionAttribute[] desc = (DescriptionAttribute[])typeof(ManagedStyleSheet).GetField(sheet.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            // Plain concatenation with no separator added; with settings "/" and "workarea/",
            // reset gives "/workarea/csslib/reset.css".
            string path = ConfigurationManager.AppSettings["ek_sitePath"] + ConfigurationManager.AppSettings["ek_appPath"] + desc[0].Description;
            return RegisterCss(control, path, sheet.ToString(), target);
        }

        public static bool RegisterCss(Control control, string path, string key)
        {
            return RegisterCss(control, path, key, BrowserTarget.All);
        }

        public static bool RegisterCss(Control control, string path, string key, bool inHeader)
        {
            return RegisterCss(control, path, key, BrowserTarget.All);
        }

        /// <summary>
        /// Adds a link to the sheet at path to the page header under key, unless one is there; a
        /// sheet for old Internet Explorer versions goes in a conditional comment. False when the
        /// page has no server-side header.
        /// </summary>
        public static bool RegisterCss(Control control, string path, string key, BrowserTarget target)
        {
            Page page = control.Page;
            // Page is null before the control is in a page, and Header is null unless the page's
            // head is a server control.
            if (page == null || page.Header == null)
            {
                return false;
            }
            // The prefix keeps these keys from clashing with other Page.Items entries.
            key = "JallavikCss_" + key;
            // Page.Items lasts one request, so a repeat in that request returns true and the first
            // path registered under the key stays.
            if (page.Items[key] != null)
            {
                return true;
            }
            // Marks the key before building the link, so later calls in this request see it as
            // registered.
            page.Items[key] = path;
            HtmlLink link = new HtmlLink();
            link.Href = path;
            link.Attributes["rel"] = "stylesheet";
            link.Attributes["type"] = "text/css";
            // Maps the target to a conditional-comment expression, for example IE7OrLess to "lte
            // IE 7".
            string condition = target == BrowserTarget.IE7 ? "IE 7" : target == BrowserTarget.IE8 ? "IE 8" : target == BrowserTarget.IE7OrGreater ? "gte IE 7" : target == BrowserTarget.IE7OrLess ? "lte IE 7" : null;
            if (condition == null)
            {
                page.Header.Controls.Add(link);
            }
            else
            {
                // The three controls go in this order so that the link sits between the opening
                // and closing comment markers.
                page.Header.Controls.Add(new LiteralControl("<!--[if " + condition + "]>"));
                page.Header.Controls.Add(link);
                page.Header.Controls.Add(new LiteralControl("<![endif]-->"));
            }
            return true;
        }
    }
}

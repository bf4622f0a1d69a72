#region Using Directives


using static Jallavik.Cms.Controls.Cart;
using Jallavik.Cms;

#endregion

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_cartControl interface.
    /// 
    /// Commerce cart control contract.
    /// </summary>
    public interface ICartControl
    {
        /// <summary>
        /// path to Jallavik application root
        /// </summary>
        string AppImgPath { get; }

        /// <summary>
        /// path to current application root
        /// </summary>
        string AppPath { get; }

        /// <summary>
        /// path to Jallavik application root
        /// </summary>
        string BasePath { get; }

        /// <summary>
        /// browser type (xsl override)
        /// </summary>
        string Browser { get; }

        /// <summary>
        /// browser version (integer) (xsl override)
        /// </summary>
        string BrowserMajorVersion { get; }

        /// <summary>
        /// browser version (float) (xsl override)
        /// </summary>
        string BrowserMinorVersion { get; }

        /// <summary>
        /// The "rapid-replay" is a build() opcode which returns json.  One bump and markup is returned in place of the XSLT path.
        /// build(1) call returns the right bumper.  The json object model has a markup warehouse facility and instructions on how
        /// to properly bind the warehouse markup into the DOM.
        /// <param name="mode"></param>
        /// </summary>
        void BuildOutput(OutputMode mode);

        /// <summary>
        /// Callback result.
        /// </summary>
        string Callbackresult { get; set; }

        /// <summary>
        /// Path to page 'Checkout.aspx'
        /// </summary>
        string TemplateCheckout { get; }

        /// <summary>
        /// control clientID
        /// </summary>
        string ClientID { get; }

        /// <summary>
        /// custom xml which the user sent into the control (xsl override)
        /// </summary>
        string CustomXml { get; }

        /// <summary>
        /// Coupons can be enabled on base of attribute and/or
        /// site-wide setting.
        /// </summary>
        bool EnableCoupons { get; }

        /// <summary>
        /// Images can be enabled site-wide.
        /// </summary>
        bool EnableImages { get; }

        /// <summary>
        /// Load-up message for use by all pages and controls, a convenience.
        /// </summary>
        /// <param name="msg"></param>
        /// <returns></returns>
        string GetMessage(string msg);

        /// <summary>
        /// Control for sending data to log.
        /// </summary>
        IPublishEvent GetIPublishEvent { get; }

        /// <summary>
        /// Hook into the Callback Event pipeline.
        /// </summary>
        /// <param name="handler"></param>
        void HookAjaxCallbackEvent(AjaxCallbackEventHandler handler);

        /// <summary>
        /// true if the request originator is logged-in (xsl override)
        /// </summary>
        string IsLoggedIn { get; }

        /// <summary>
        /// localization
        /// </summary>
        long LanguageID { get; }

        /// <summary>
        /// loading image (css override)
        /// </summary>
        string LoadingImage { get; }

        /// <summary>
        /// required attribute on control (xsl override)
        /// </summary>
        string Mode { get; }

        /// <summary>
        /// Page IDs can be dynamic.  This attribute is the DynamicParameter value.
        /// </summary>
        string DynamicProductParameter { get; }

        /// <summary>
        /// Path to page 'Product.aspx'
        /// </summary>
        string TemplateProduct { get; }

        /// <summary>
        /// Path to page 'Shopping.aspx'
        /// </summary>
        string TemplateShopping { get; }

        /// <summary>
        /// Path to page 'Shopping.aspx'
        /// </summary>
        string TemplateShoppingFullUrl { get; }

        /// <summary>
        /// Indicator is set by user control to indicate what string resource to
        /// transmit with save cart mode.  This attribute may get replaced by something nicer.
        /// </summary>
        string Text { get; set; }

        /// <summary>
        /// Settings for site.
        /// </summary>
        Jallavik.Cms.SettingsData Settings { get; set; }

        /// <summary>
        /// if true, the cart has a subscription product, so express checkout would need to be disabled.
        /// </summary>
        bool CartHasSubscriptionProducts { get; }

    }
}

/*
 * Turns a cart control's settings into a flat run of XML elements (mode, client id, URLs, paths,
 * language, feature flags, browser, validity, payment support) and copies them raw into the
 * caller's writer. The elements are first written to a private StringWriter-backed XmlTextWriter,
 * and only the finished string is copied at the end. No wrapping element is added, so the fragment
 * lands inside whatever element the caller has open. An exception raised while building is
 * published through the control's event publisher, and because the copy is the last step, the
 * caller's writer is then left untouched.
 */
using System;
using System.Xml;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Controls.Commerce.CartControl;
using System.Web;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// data parameters which get encoded in clientside control and decoded in jquery plugin
    /// </summary>
    internal class CartControlCommonXml
    {
        #region Private Data
        /// <summary>
        /// Supplies every value written except sitePath and isValid.
        /// </summary>
        private ICartControl _icv = null;
        /// <summary>
        /// Stays false unless the two-argument constructor sets it. Emitted as isValid.
        /// </summary>
        private bool _valid = false;
        /// <summary>
        /// Used only to read SitePath for the sitePath element.
        /// </summary>
        private Jallavik.Cms.CommonApi _cApi = new Jallavik.Cms.CommonApi();
        #endregion

        #region Constructors
        /// <summary>
        /// default constructor for CartControlCommonXml
        /// </summary>
        private CartControlCommonXml()
        {
        }

        /// <summary>
        /// Constructor for CartControlCommonXml
        /// </summary>
        /// <param name="icv">ICartControl type</param>
        public CartControlCommonXml(ICartControl icv)
        {
            this._icv = icv;
        }

        /// <summary>
        /// Constructor for CartControlCommonXml
        /// </summary>
        /// <param name="icv">ICartControl type</param>
        /// <param name="isValid">bool isValid</param>
        public CartControlCommonXml(ICartControl icv, bool isValid)
        {
            this._icv = icv;
            this._valid = isValid;
        }

        #endregion

        #region Add common XML
        /// <summary>
        /// Add common XML to specified XmlTextWriter 
        /// </summary>
        /// <param name="xtw">XmlTextWriter</param>
        public void AddXml(XmlTextWriter xtw)
        {   
            // A separate buffer, so a failure partway through never leaves half the elements in
            // the caller's writer.
            System.IO.StringWriter strWrite = new System.IO.StringWriter();
            XmlTextWriter transformedXtw = new XmlTextWriter(strWrite);
            
            try
            {
                transformedXtw.WriteElementString("dataMode", this._icv.Mode);
                transformedXtw.WriteElementString("controlId", this._icv.ClientID);
                transformedXtw.WriteElementString("isLoggedIn", this._icv.IsLoggedIn);
                transformedXtw.WriteElementString("loadingImage", this._icv.LoadingImage);
                transformedXtw.WriteElementString("shoppingUrl", this._icv.TemplateShopping);
                // Unlike shoppingUrl, this carries the full shopping URL URL-encoded, for use as a
                // parameter value.
                transformedXtw.WriteElementString("shoppingUrlEncoded", Jallavik.Cms.Common.EkFunctions.UrlEncode(this._icv.TemplateShoppingFullUrl));
                transformedXtw.WriteElementString("checkoutUrl", this._icv.TemplateCheckout);
                transformedXtw.WriteElementString("productDetailsURL", this._icv.TemplateProduct);
                transformedXtw.WriteElementString("productDetailsParameterName", this._icv.DynamicProductParameter);
                // The same AppPath value goes out under two element names, applicationPath and
                // appPath.
                transformedXtw.WriteElementString("applicationPath", this._icv.AppPath);
                transformedXtw.WriteElementString("appPath", this._icv.AppPath);
                transformedXtw.WriteElementString("sitePath", this._cApi.SitePath);
                transformedXtw.WriteElementString("applicationImagePath", this._icv.AppImgPath);
                transformedXtw.WriteElementString("languageId", this._icv.LanguageID.ToString());
                // bool.ToString gives "True" or "False". Lowercasing yields "true" or "false".
                transformedXtw.WriteElementString("enableCoupons", this._icv.EnableCoupons.ToString().ToLower());
                transformedXtw.WriteElementString("enableImages", this._icv.EnableImages.ToString().ToLower());
                transformedXtw.WriteElementString("browser", this._icv.Browser.ToLower());
                transformedXtw.WriteElementString("browserMajorVersion", this._icv.BrowserMajorVersion);
                transformedXtw.WriteElementString("browserMinorVersion", this._icv.BrowserMinorVersion);
                transformedXtw.WriteElementString("isValid", this._valid.ToString().ToLowerInvariant());
                transformedXtw.WriteElementString("paypalSupported", this._icv.Settings.PaymentSettings.PayPal.ToString().ToLower());
                //Bug 60518: google is serializing to 'True' and 'False' which breaks it in jquery.
                transformedXtw.WriteElementString("googleSupported", false.ToString().ToLower());
                // CustomXml is inserted unescaped after the fixed elements, so it must already be
                // well-formed markup.
                transformedXtw.WriteRaw(this._icv.CustomXml);

                // Copies the buffered elements as raw text, so they are not escaped again.
                xtw.WriteRaw(strWrite.ToString());
            }
            catch (Exception ex)
            {
                this._icv.GetIPublishEvent.PublishEvent("lbl error building ui", true, ex, System.Diagnostics.EventLogEntryType.Error);
            }
            finally
            {
                transformedXtw = null;
                strWrite = null;
            }
        }
        #endregion
    }
}

#region Using Directives

using System;
using System.Diagnostics;
using System.IO;
using System.Xml;

using Jallavik;
using Jallavik.Cms;
using Jallavik.Cms.Controls.Commerce.CartControl;

#endregion

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Build xml to feed the xslt with.
    /// </summary>
    internal class CartControlXml
    {
        /// <summary>
        /// Control which may have child controls which call this child class.
        /// </summary>
        private ICartControl _icv;

        /// <summary>
        /// Model backing control has all data and actions which are needed
        /// to implement the use cases.
        /// </summary>
        private ICartModel _icm;

        /// <summary>
        /// Do not use this constructor.
        /// </summary>
        private CartControlXml()
        {
        }

        /// <summary>
        /// Constructor takes required arguments.
        /// </summary>
        /// <param name="icv"></param>
        /// <param name="icm"></param>
        public CartControlXml(ICartControl icv, ICartModel icm)
        {
            _icv = icv;
            _icm = icm;
        }

        /// <summary>
        /// Return xml for stream to xslt.
        /// </summary>
        /// <returns></returns>
        public string GetXml()
        {
            // Stays empty if anything throws, so callers get an empty string rather than an
            // exception.
            string xmlOut = string.Empty;

            try
            {
                bool refShowAdvisories = false;

                // Model may be null; advisories then default to false and the common section is
                // built without them.
                if (_icm != null)
                {
                    refShowAdvisories = _icm.ValidateCart();
                }

                // xml starts here

                StringWriter sw = new StringWriter();
                XmlTextWriter xtw = new XmlTextWriter(sw);

                xtw.WriteStartElement("root");

                //
                // common data
                //

                CartControlCommonXml ccxCommon = new CartControlCommonXml(_icv, refShowAdvisories);
                // Sections are appended in a fixed order under root; the XSLT may depend on this
                // order.
                ccxCommon.AddXml(xtw);

                //
                // common localized (language-specific) resource strings
                //

                CartControlResourceStringsXml ccxResource = new CartControlResourceStringsXml(_icv);
                ccxResource.AddXml(xtw);

                //
                // cart
                //

                CartXml cxCart = new CartXml(_icv, _icm);
                cxCart.AddXml(xtw);

                //
                // coupons
                //

                CouponXml cxCoupon = new CouponXml(_icm, _icv.EnableCoupons, (IPublishEvent)_icv);
                // The control is cast to IPublishEvent, so the control object must implement that
                // interface or this throws.
                cxCoupon.AddXml(xtw);

                //
                // saved carts
                //

                SavedCartXml cxSavedCart = new SavedCartXml(_icm, _icv);
                cxSavedCart.AddXml(xtw);

                // xml ends here

                xtw.WriteEndElement();

                // Captured before closing the writers, since the text is read from the
                // StringWriter buffer.
                xmlOut = sw.ToString();

                xtw.Close();
                sw.Close();
                xtw = null;
            }
            catch (Exception ex)
            {
                // Publishing instead of throwing keeps the page alive; an empty string is
                // returned.
                _icv.GetIPublishEvent.PublishEvent(
                    "lbl error building ui",
                    true,
                    ex, 
                    EventLogEntryType.Error
                );
            }

            return xmlOut;
        }
    }
}

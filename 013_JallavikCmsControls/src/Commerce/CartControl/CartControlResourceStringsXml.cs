/*
 * Writes the cart control's localized labels into a resourceStrings element on the caller's XML
 * writer. Each label element is filled by asking the control for a message by key, and the element
 * name does not always match the key. The html labels go to a private string buffer first. They
 * are copied in raw only after the javascript label element has been written straight to the
 * caller's writer, so in the output javascriptResourceStrings comes before the html labels. Any
 * exception is published through the control's event publisher, and the outer element is closed
 * either way.
 */
#region Using Directives

using System;
using System.Diagnostics;
using System.IO;
using System.Xml;

using Jallavik;
using Jallavik.Cms.Controls.Commerce.CartControl;

#endregion

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    using Jallavik.Cms;

    /// <summary>
    /// Base class for displaying XML output.
    /// </summary>
    internal class CartControlResourceStringsXml
    {
        /// <summary>
        /// Control which may have child controls which call this child class.
        /// </summary>
        private ICartControl _icv;

        /// <summary>
        /// Do not use this constructor.
        /// </summary>
        private CartControlResourceStringsXml()
        {
        }

        /// <summary>
        /// Control which may have child controls which call this child class.
        /// </summary>
        /// <param name="icv"></param>
        public CartControlResourceStringsXml(ICartControl icv)
        {
            // AddXml relies on this one reference for both message lookup and error publishing.
            _icv = icv;
        }

        /// <summary>
        /// Append to an xml stream.
        /// </summary>
        /// <param name="xtw"></param>
        public void AddXml(XmlTextWriter xtw)
        {
            // Buffer for the html labels: a failure partway through leaves none of them in the
            // caller's stream, rather than a partial list.
            StringWriter sw = new StringWriter();
            XmlTextWriter xtwOut = new XmlTextWriter(sw);

            // Opened before the try so that the end element written after the finally pairs with
            // it whether or not building the strings fails.
            xtw.WriteStartElement("resourceStrings");

            try
            {
                //
                // build html-display resources
                //

                xtwOut.WriteElementString("stringCatalogItem", _icv.GetMessage("lbl catalog item"));
                xtwOut.WriteElementString("stringCatalogItems", _icv.GetMessage("lbl catalog items"));
                xtwOut.WriteElementString("stringLastUpdated", _icv.GetMessage("lbl last updated"));
                // The MSRP element is filled from the list price key, not from a key of its own.
                xtwOut.WriteElementString("stringMsrp", _icv.GetMessage("lbl list price"));
                xtwOut.WriteElementString("stringOk", _icv.GetMessage("lbl ok"));
                // Cancel and Delete are looked up under button keys, unlike the label keys around
                // them.
                xtwOut.WriteElementString("stringCancel", _icv.GetMessage("btn cancel"));
                xtwOut.WriteElementString("stringDelete", _icv.GetMessage("btn delete"));
                // stringPrice carries the sale price text; the list price text is under stringMsrp
                // above.
                xtwOut.WriteElementString("stringPrice", _icv.GetMessage("lbl sale price"));
                xtwOut.WriteElementString("stringQuantity", _icv.GetMessage("lbl quantity"));
                xtwOut.WriteElementString("stringSku", _icv.GetMessage("lbl calatog entry sku"));
                xtwOut.WriteElementString("stringTotal", _icv.GetMessage("lbl total"));
                xtwOut.WriteElementString("stringActiveCart", _icv.GetMessage("lbl active cart"));
                xtwOut.WriteElementString("stringApplyCoupon", _icv.GetMessage("lbl apply coupon"));
                xtwOut.WriteElementString("stringCart", _icv.GetMessage("lbl cart"));
                xtwOut.WriteElementString("stringCartLabel", _icv.GetMessage("lbl cart label"));
                xtwOut.WriteElementString("stringCheckout", _icv.GetMessage("lbl checkout"));
                xtwOut.WriteElementString("stringContinueShopping", _icv.GetMessage("lbl continue shopping"));
                xtwOut.WriteElementString("stringCouponCodeLabel", _icv.GetMessage("lbl coupon code label"));
                xtwOut.WriteElementString("stringCreateNewCart", _icv.GetMessage("lbl create new cart"));
                xtwOut.WriteElementString("stringDeleteCart", _icv.GetMessage("lbl delete cart"));
                xtwOut.WriteElementString("stringEmptyCart", _icv.GetMessage("lbl empty cart"));
                xtwOut.WriteElementString("stringDiscountLabel", _icv.GetMessage("lbl discount label"));
                xtwOut.WriteElementString("stringEnterCouponCodeLabel", _icv.GetMessage("lbl enter coupon code label"));
                xtwOut.WriteElementString("stringNoSavedCarts", _icv.GetMessage("lbl no saved carts"));
                xtwOut.WriteElementString("stringRemoveCoupon", _icv.GetMessage("lbl remove coupon"));
                xtwOut.WriteElementString("stringRemoveFromCart", _icv.GetMessage("lbl remove from cart"));
                xtwOut.WriteElementString("stringRenameCart", _icv.GetMessage("lbl rename cart"));
                xtwOut.WriteElementString("stringSubtotal", _icv.GetMessage("lbl subtotal"));
                xtwOut.WriteElementString("stringSubtotalLabel", _icv.GetMessage("lbl subtotal label"));
                xtwOut.WriteElementString("stringTheCartIsEmpty", _icv.GetMessage("lbl the cart is empty"));
                xtwOut.WriteElementString("stringUpdateSubtotal", _icv.GetMessage("lbl update subtotal"));
                xtwOut.WriteElementString("stringViewCart", _icv.GetMessage("lbl view cart"));
                xtwOut.WriteElementString("stringYourSavedCarts", _icv.GetMessage("lbl your saved carts"));
                xtwOut.WriteElementString("stringYourShoppingCart", _icv.GetMessage("lbl your shopping cart"));
                // The generic remove text, kept apart from the cart-specific stringRemoveFromCart
                // above.
                xtwOut.WriteElementString("stringRemove", _icv.GetMessage("generic remove"));

                //
                // build javascript-display resources
                //

                xtw.WriteStartElement("javascriptResourceStrings");
                // Written directly to the outer writer, so it lands ahead of the buffered html
                // labels that are copied in raw below.
                xtw.WriteElementString("emptyActiveCartQuery", _icv.GetMessage("js: empty active cart query"));
                xtw.WriteEndElement();

                //
                // add markup
                //

                xtw.WriteRaw(sw.ToString());
            }
            catch (Exception ex)
            {
                // Published with the translate flag set, the exception attached and error level;
                // whatever was buffered is not written out.
                _icv.GetIPublishEvent.PublishEvent(
                    "lbl error building ui",
                    true,
                    ex,
                    EventLogEntryType.Error
                );
            }
            finally
            {
                // Only drops the local references; neither writer is closed here.
                sw = null;
                xtwOut = null;
            }

            // Outside the try, so the element still gets an end tag after a caught failure.
            xtw.WriteEndElement();
        }
    }
}

/*
 * Writes the active cart into a cart element on the caller's XML writer. It starts with the cart's
 * name and id. When the cart has items, it adds one cartItem per item with kit options, a link,
 * prices, images, media markup and an oddRow flag that is true for the first item and alternates
 * after that, followed by the subtotal. Elements for emptiness and for the last published error
 * and warning are always added. Everything inside cart is built in a private string buffer and
 * copied in raw at the end, so a caught exception leaves cart empty but still closed.
 */
#region Using Directives

using System;
using System.Diagnostics;
using System.IO;
using System.Xml;

using Jallavik;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls.Commerce.CartControl;

#endregion

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Base class for displaying XML output.
    /// </summary>
    internal class CartXml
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
        private CartXml()
        {
        }

        /// <summary>
        /// Control which may have child controls which call this child class.
        /// </summary>
        /// <param name="icv"></param>
        public CartXml(ICartControl icv, ICartModel icm)
        {
            // The control supplies link settings, messages and the error and warning text; the
            // model supplies the cart data.
            _icv = icv;
            _icm = icm;
        }

        /// <summary>
        /// Append to an xml stream.
        /// </summary>
        /// <param name="xtw"></param>
        public void AddXml(XmlTextWriter xtw)
        {
            StringWriter sw = new StringWriter();
            XmlTextWriter xtwOut = new XmlTextWriter(sw);

            // Opened outside the try so that the end element after the finally always pairs with
            // it.
            xtw.WriteStartElement("cart");

            try
            {
                xtwOut.WriteElementString("name", _icm.Name);
                xtwOut.WriteElementString("id", _icm.Id.ToString());

                // With no items, neither cartItems nor subTotal is written, though the empty flag
                // below still is.
                if (_icm.Items.Count > 0)
                {
                    xtwOut.WriteStartElement("cartItems");

                    // keep track of who is odd or even

                    bool oddItem = false;

                    foreach (ICartItem ici in _icm.Items)
                    {
                        xtwOut.WriteStartElement("cartItem");

                        // When both the template page and the parameter name are non-empty, the
                        // link is the template page with the product id as a query parameter;
                        // otherwise it is the item's quicklink. Example: template Product.aspx,
                        // parameter id and product 42 give Product.aspx?id=42.
                        string linkOut = (_icv.TemplateProduct.Length > 0 && _icv.DynamicProductParameter.Length > 0)?
                            _icv.TemplateProduct + "?" + _icv.DynamicProductParameter + "=" + ici.ProductId.ToString() :
                            ici.Quicklink;

                        // kit item(s) 

                        xtwOut.WriteStartElement("kitItems");

                        // kitItems is always written, left empty for items with no kit entries.
                        foreach (IKitItem iki in ici.KitItems)
                        {
                            xtwOut.WriteStartElement("kitItem");

                            xtwOut.WriteElementString("name", iki.Name);
                            xtwOut.WriteElementString("optionName", iki.OptionName);

                            xtwOut.WriteEndElement();
                        }

                        xtwOut.WriteEndElement();

                        //
                        // write out item data
                        //

                        xtwOut.WriteElementString("name", ici.Name);
                        xtwOut.WriteElementString("nameExtended", ici.NameExtended);
                        xtwOut.WriteElementString("id", ici.Id.ToString());
                        xtwOut.WriteElementString("productId", ici.ProductId.ToString());
                        xtwOut.WriteElementString("sku", ici.Sku);
                        xtwOut.WriteElementString("language", ici.ProductLanguage.ToString());
                        xtwOut.WriteElementString("link", linkOut);
                        xtwOut.WriteElementString("quantity", ici.Count.ToString());
                        // Names differ from the model: itemPrice holds the list price, earlyPrice
                        // the sale price and extendedPrice the item total.
                        xtwOut.WriteElementString("itemPrice", ici.ListPrice);
                        xtwOut.WriteElementString("earlyPrice", ici.SalePrice);
                        xtwOut.WriteElementString("extendedPrice", ici.Total);
                        // The catalog entry type is emitted as its enum hash code, which for an
                        // int-backed enum equals its numeric value.
                        xtwOut.WriteElementString("productType", ici.ProductType.GetHashCode().ToString());
                        xtwOut.WriteElementString("image", ici.Image);
                        xtwOut.WriteElementString("imagethumbnail", ici.ImageThumbnail);

                        //
                        // media
                        //

                        xtwOut.WriteStartElement("media");

                        // Raw markup from the shared media helper goes inside media without
                        // escaping.
                        xtwOut.WriteRaw(ECommerceControl.GetMediaXML(ici.Media, ici.Image));

                        xtwOut.WriteEndElement();

                        //
                        // odd/even processing
                        //

                        xtwOut.WriteElementString("oddRow", (oddItem = !oddItem).ToString().ToLower());

                        //
                        // complete cart item
                        //

                        xtwOut.WriteEndElement();
                    }

                    xtwOut.WriteEndElement();

                    // The subtotal comes straight from the model and is not summed from the items
                    // here.
                    xtwOut.WriteElementString("subTotal", _icm.Subtotal);
                }

                // bool.ToString gives True or False, so ToLower yields lowercase true or false.
                xtwOut.WriteElementString("empty", _icm.IsEmpty.ToString().ToLower());
                // error is true whenever the publisher holds any last error text, including text
                // published before this method ran.
                xtwOut.WriteElementString("error", (_icv.GetIPublishEvent.LastPublishedError.Length > 0).ToString().ToLower());
                xtwOut.WriteElementString("errorMessage", _icv.GetIPublishEvent.LastPublishedError);
                xtwOut.WriteElementString("warning", (_icv.GetIPublishEvent.LastPublishedWarning.Length > 0).ToString().ToLower());
                xtwOut.WriteElementString("warningMessage", _icv.GetIPublishEvent.LastPublishedWarning);

                // Copies the buffered markup into cart only after every element has been built.
                xtw.WriteRaw(sw.ToString());
            }
            catch (Exception ex)
            {
                // Reported at error level with the translate flag and the exception; the buffered
                // partial markup is dropped.
                _icv.GetIPublishEvent.PublishEvent(
                    "lbl error building ui",
                    true,
                    ex, 
                    EventLogEntryType.Error
                );
            }
            finally
            {
                sw = null;
                xtwOut = null;
            }

            // Outside the try, so cart is closed even after a caught failure.
            xtw.WriteEndElement();
        }
    }
}

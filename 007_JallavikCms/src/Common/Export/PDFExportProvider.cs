/*
 * Renders an order as a one-page PDF and returns its bytes. ExportToFile casts the object to
 * OrderData and opens a page on the provider's PdfLibHelper. For an order with a positive Id it
 * then lays out four table groups in order: order header fields, a ship-to/bill-to address pair, a
 * line-item heading, and line items followed by totals. Each row is built with BeginRow, one
 * AddColumn per cell and EndRow, and each table is closed with EndTable. PdfLibHelper.EndPage then
 * writes the PDF objects and the stream's bytes are returned; string export is not supported.
 */
using System;
using System.Configuration;
using System.Linq;
using System.Web;
using System.IO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Common.Export.PdfLibrary;
using Jallavik.Cms.Common.Export.Provider;
using Jallavik.Cms.Common.Export;
using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Common.Export
{
    /// <summary>
    /// Represents a handler for output the Order as a cart then it outputs it in a PDF-ready format.
    /// </summary>
    public class PDFExportProvider : ExportProvider, IExport 
    {
        /// <summary>
        /// One helper per provider instance. Each ExportToFile call starts a new page on it with
        /// BeginPage and finishes it with EndPage, so the helper's current page is replaced on
        /// every call.
        /// </summary>
        private PdfLibHelper pdfHelper = new PdfLibHelper();

        /// <summary>
        /// This initializes a new instance of the <see cref="PDFExportProvider" /> class.
        /// </summary>
        public PDFExportProvider()
        { }

        /// <summary>
        /// Delegates to the two-argument overload with no request information; that overload never
        /// reads the argument.
        /// </summary>
        public override byte[] ExportToFile(object cmsObject)
        {
            return this.ExportToFile(cmsObject, null);
        }

        /// <summary>
        /// This method Generates a PDF File from the order object.
        /// </summary>
        /// <param name="cmsObject">This parameter should be a Order object.</param>
        /// <param name="requestinfo">Not Used</param>
        /// <returns>This method returns a byte[] array.</returns>
        public override byte[] ExportToFile(object cmsObject, EkRequestInformation requestinfo)
        {
            // A direct cast: a null argument gives a null order, while an object of another type
            // throws InvalidCastException before any page is begun.
            OrderData order = (OrderData)cmsObject;
            // The page is begun before the order is checked, so a null order, or one whose Id is
            // zero or negative, still produces a PDF, with an empty page.
            PdfLibHelper.HelperPage page = pdfHelper.BeginPage();

            if (order != null && order.Id > 0)
            {
                // Header block of label/value pairs. Labels are right-aligned and values
                // left-aligned in two 100-wide columns, and the widths of the first row fix the
                // layout for the table's later rows.
                page.BeginTable(Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                // Border and background get the same color values, so the cell borders do not
                // stand out from the cells.
                page.TableBorderRGB(255, 255, 255);
                page.TableBackgroundRGB(255, 255, 255);
                page.BeginRow();
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl customer id"), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.RightAlign);
                page.AddColumn(order.Customer.Id.ToString(), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl order number"), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.RightAlign);
                page.AddColumn(order.Id.ToString(), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl order date"), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.RightAlign);
                page.AddColumn(order.DateCreated.ToString(), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(pdfHelper.GetLocalizedMessage("generic status"), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.RightAlign);
                page.AddColumn(order.Status.ToString(), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                // The ship date row is added only when the first order part has a shipped date
                // later than DateTime.MinValue; the minimum value is treated as no ship date.
                if (order.Parts[0].DateShipped > DateTime.MinValue)
                {
                    page.BeginRow();
                    page.AddColumn(pdfHelper.GetLocalizedMessage("lbl ship date"), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.RightAlign);
                    page.AddColumn(order.Parts[0].DateShipped.ToString(), 100, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                    page.EndRow();
                }
                page.EndTable();
                page.AddSpacing();

                AddressData billingAddress, shippingAddress;
                // Addresses are loaded by id. An id of zero or less gives a new, empty
                // AddressData, so the address table still gets every row, filled from that
                // object's default property values.
                IAddress addressManager = ObjectFactory.GetAddress();
                if (order.BillingAddressId > 0)
                {
                    billingAddress = addressManager.GetItem(order.BillingAddressId);
                }
                else
                {
                    billingAddress = new AddressData();
                }

                // The shipping address comes from the first order part only.
                if (order.Parts[0].ShippingAddressId > 0)
                {
                    shippingAddress = addressManager.GetItem(order.Parts[0].ShippingAddressId);
                }
                else
                {
                    shippingAddress = new AddressData();
                }

                // Address heading row: two 280-wide cells, 560 in total, which fits within the
                // 612-wide page minus its two 10-unit side margins (592).
                page.BeginTable(Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.TableBorderRGB(190, 190, 190);
                page.TableBackgroundRGB(190, 190, 190);
                page.BeginRow();
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl ship to"), 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl bill to"), 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.EndRow();
                page.EndTable();
                // Each following row pairs the shipping value in the left column with the billing
                // value in the right column, matching the heading order of ship to, then bill to.
                page.BeginTable(Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.TableBorderRGB(215, 215, 215);
                page.TableBackgroundRGB(225, 225, 225);
                page.BeginRow();
                page.AddColumn(shippingAddress.Name, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(billingAddress.Name, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(shippingAddress.Company, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(billingAddress.Company, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(shippingAddress.AddressLine1, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(billingAddress.AddressLine1, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(shippingAddress.AddressLine2, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(billingAddress.AddressLine2, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(shippingAddress.City, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(billingAddress.City, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                // Region and country are objects that may be null; GetRegion and GetCountry turn
                // null into an empty cell.
                page.AddColumn(GetRegion(shippingAddress.Region), 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(GetRegion(billingAddress.Region), 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(GetCountry(shippingAddress.Country), 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(GetCountry(billingAddress.Country), 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(shippingAddress.PostalCode, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(billingAddress.PostalCode, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.BeginRow();
                page.AddColumn(shippingAddress.Phone, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.AddColumn(billingAddress.Phone, 280, Jallavik.Cms.Common.Export.PdfLibrary.Align.LeftAlign);
                page.EndRow();
                page.EndTable();
                page.AddSpacing();

                // Line-item heading: 300 + 90 + 90 + 90 = 570 wide, within the 592 units between
                // the margins.
                page.BeginTable(Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.TableBorderRGB(190, 190, 190);
                page.TableBackgroundRGB(190, 190, 190);
                page.BeginRow();
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl description"), 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl quantity"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl sale price"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.AddColumn(pdfHelper.GetLocalizedMessage("lbl total"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                page.EndRow();
                page.EndTable();

                // The items-and-totals table is written only when the order has at least one part,
                // and its line items come from the first part only.
                if (order.Parts.Count > 0)
                {
                    page.BeginTable(Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.TableBorderRGB(215, 215, 215);
                    page.TableBackgroundRGB(225, 225, 225);
                    // Each order line becomes one row under the four headings above.
                    for (int i = 0; i < order.Parts[0].Lines.Count; i++)
                    {
                        page.BeginRow();
                        page.AddColumn(order.Parts[0].Lines[i].ProductTitle, 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                        page.AddColumn(order.Parts[0].Lines[i].Quantity.ToString(), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                        // The price columns show the line's PriceSubTotal and PriceTotal, each
                        // formatted with the order currency's culture code.
                        page.AddColumn(EkFunctions.FormatCurrency(order.Parts[0].Lines[i].PriceSubTotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                        page.AddColumn(EkFunctions.FormatCurrency(order.Parts[0].Lines[i].PriceTotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign); 
                        if (order.Parts[0].Lines[i].ItemType == EkEnumeration.CatalogEntryType.Kit)
                        {					        
                            for (int j = 0; j < order.Parts[0].Lines[i].Configuration.KitOptions.Count; j++)
                            {
                            }
                        }
                        page.EndRow();
                    }
                    // Totals rows leave the first two cells empty, so each label sits under the
                    // sale price heading and its amount under the total heading.
                    page.BeginRow();
                    page.AddColumn("", 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn("", 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(pdfHelper.GetLocalizedMessage("lbl subtotal"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(EkFunctions.FormatCurrency(order.Subtotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.EndRow();
                    // Totals follow in a fixed order: subtotal, coupon total, tax, shipping,
                    // shipping tax and order total. Each amount is read from the order as stored
                    // and is not recomputed here.
                    page.BeginRow();
                    page.AddColumn("", 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn("", 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(pdfHelper.GetLocalizedMessage("lbl coupon total"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(EkFunctions.FormatCurrency(order.CouponTotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.EndRow();
                    page.BeginRow();
                    page.AddColumn("", 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn("", 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(pdfHelper.GetLocalizedMessage("lbl wa tax"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(EkFunctions.FormatCurrency(order.TaxTotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.EndRow();
                    page.BeginRow();
                    page.AddColumn("", 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn("", 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(pdfHelper.GetLocalizedMessage("lbl wa shipping"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(EkFunctions.FormatCurrency(order.ShippingTotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.EndRow();
                    page.BeginRow();
                    page.AddColumn("", 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn("", 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(pdfHelper.GetLocalizedMessage("lbl ship tax"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(EkFunctions.FormatCurrency(order.ShippingTaxTotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.EndRow();
					page.BeginRow();
                    page.AddColumn("", 300, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn("", 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(pdfHelper.GetLocalizedMessage("lbl total"), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.AddColumn(EkFunctions.FormatCurrency(order.OrderTotal, order.Currency.CultureCode), 90, Jallavik.Cms.Common.Export.PdfLibrary.Align.CenterAlign);
                    page.EndRow();
                    page.EndTable();
                }
            }
            
            // EndPage writes the remaining PDF objects and closes the stream. MemoryStream.ToArray
            // still returns the written bytes after Close, but EndPage must come before ToArray or
            // the document is incomplete.
            pdfHelper.EndPage();
            return page.File.ToArray();
        }

        /// <summary>
        /// This method is not supported and always throws.
        /// </summary>
        /// <param name="cmsObject">This parameter should be a Order object.</param>
        public override string ExportToString(object cmsObject)
        {
            // Throws for every input, with a localized message.
            throw new CmsException(pdfHelper.GetLocalizedMessage("provider method not implemented"));
        }


        #region Address Helpers
        /// <summary>
        /// Returns the name of the region, or an empty string when there is none.
        /// </summary>
        protected string GetRegion(RegionData regionData)
        {
            // A missing region becomes an empty string; otherwise the name is returned as stored.
            if (regionData == null) 
                return "";
            else
                return regionData.Name;
        }
      
        /// <summary>
        /// Returns the name of the country, or an empty string when there is none.
        /// </summary>
        protected string GetCountry(CountryData countryData)
        {
            // A missing country becomes an empty string; otherwise the name is returned as stored.
            if (countryData == null)
                return "";
            else
                return countryData.Name;
        }
        #endregion

    } // END CLASS
} // END NAMESPACE

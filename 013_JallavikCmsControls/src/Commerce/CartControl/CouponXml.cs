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
    /// <summary>
    /// Base class for displaying XML output.
    /// </summary>
    internal class CouponXml
    {
        /// <summary>
        /// Model backing control has all data and actions which are needed
        /// to implement the use cases.
        /// </summary>
        private ICartModel _icm;

        /// <summary>
        /// Coupons can be disabled site-wide.
        /// </summary>
        private bool _enableCoupons;

        /// <summary>
        /// Used to publish errors as they are handled.
        /// </summary>
        private IPublishEvent _iPublishEvent;

        /// <summary>
        /// Do not use this constructor.
        /// </summary>
        private CouponXml()
        {
        }

        /// <summary>
        /// Control which may have child controls which call this child class.
        /// </summary>
        /// <param name="icm"></param>
        /// <param name="enableCoupons"></param>
        /// <param name="iPublishEvent"></param>
        public CouponXml(ICartModel icm, bool enableCoupons, IPublishEvent iPublishEvent)
        {
            _icm = icm;
            _enableCoupons = enableCoupons;
            _iPublishEvent = iPublishEvent;
        }

        /// <summary>
        /// Append to an xml stream.
        /// </summary>
        /// <param name="xtw"></param>
        public void AddXml(XmlTextWriter xtw)
        {
            StringWriter sw = new StringWriter();
            XmlTextWriter xtwOut = new XmlTextWriter(sw);

            xtw.WriteStartElement("couponItems");

            try
            {
                if (_enableCoupons)
                {
                    // Coupons are listed only for a loaded, non-empty cart with a positive ID.
                    if ((_icm != null) && (!_icm.IsEmpty) && (_icm.Id > 0))
                    {
                        // Starts true and toggles before writing, so the first coupon reports
                        // false; saved carts start the other way round.
                        bool oddRow = true;

                        foreach (ICartCoupon iccCoupon in _icm.Coupons)
                        {
                            xtwOut.WriteStartElement("couponItem");

                            xtwOut.WriteElementString("couponCode", iccCoupon.Code);
                            xtwOut.WriteElementString("discountAmount", iccCoupon.Discount);
                            // Always written as true, whatever the coupon's state.
                            xtwOut.WriteElementString("isValid", "true"); // place holder
                            xtwOut.WriteElementString("isApplied", iccCoupon.Applied.ToString().ToLowerInvariant());
                            xtwOut.WriteElementString("oddRow", (oddRow = !oddRow).ToString().ToLower());

                            xtwOut.WriteEndElement();
                        }
                    }
                }

                // Runs even when coupons are disabled, producing an empty couponItems element.
                xtw.WriteRaw(sw.ToString());
            }
            catch (Exception ex)
            {
                _iPublishEvent.PublishEvent(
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

            // Closes couponItems whatever happened in the try.
            xtw.WriteEndElement();
        }
    }
}

/*
 * Wraps a checkout order identifier as a payment method; GetPayment copies posted values without
 * validating them.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Specialized;

    [Serializable]
    public class GoogleCheckoutPayment : PaymentMethod
    {
        /// <summary>
        /// Null until set through a constructor, the property or GetPayment.
        /// </summary>
        private string _googleOrderId = null;

        public GoogleCheckoutPayment()
        {
        }

        public GoogleCheckoutPayment(string orderNumber, string payerId)
        {
            this._googleOrderId = orderNumber;
        }

        public string OrderNumber
        {
            get
            {
                return this._googleOrderId;
            }
            set
            {
                this._googleOrderId = value;
            }
        }
        /// <summary>
        /// The token is put on the result as its OrderNumber; the payerId is read but not stored.
        /// </summary>
        public override PaymentMethod GetPayment(NameValueCollection postBackData)
        {
            string msg = string.Empty;
            string token = string.Empty;
            string payerId = string.Empty;

            // Absent keys become empty strings, so the result can carry an empty OrderNumber
            // without any exception being thrown.
            msg = postBackData["param__token"];
            if (msg != null)
                token = msg;

            msg = postBackData["param__payerId"];
            if (msg != null)
                payerId = msg;

            // A new instance is returned; the one GetPayment is called on is left unchanged.
            return new GoogleCheckoutPayment(token, payerId);
        }
    }
}

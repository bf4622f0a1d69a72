/*
 * Carries a PayPal token and payer id as a payment method; GetPayment lifts both from posted data
 * without validation.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Specialized;

    [Serializable]
    public class PayPalPayment : PaymentMethod
    {
        /// <summary>
        /// Both fields stay null until a constructor, a setter or GetPayment assigns them.
        /// </summary>
        private string _token = null;
        private string _payerId = null;

        public PayPalPayment()
        {
        }

        public PayPalPayment(string token, string payerId)
        {
            this._token = token;
            this._payerId = payerId;
        }

        public string Token
        {
            get
            {
                return this._token;
            }
            set
            {
                this._token = value;
            }
        }

        public string PayerId
        {
            get
            {
                return this._payerId;
            }
            set
            {
                this._payerId = value;
            }
        }
        public override PaymentMethod GetPayment(NameValueCollection postBackData)
        {
            string msg = string.Empty;
            string token = string.Empty;
            string payerId = string.Empty;

            // Missing keys leave empty strings rather than null. Neither value is checked, so the
            // result may hold two empty strings.
            msg = postBackData["param__token"];
            if (msg != null)
                token = msg;

            msg = postBackData["param__payerId"];
            if (msg != null)
                payerId = msg;

            // The result is a new instance; the billing name and address from the base class are
            // left unset.
            PayPalPayment payPalPayment = new PayPalPayment();
            payPalPayment.Token = token;
            payPalPayment.PayerId = payerId;
            return payPalPayment;
        }

    }
}

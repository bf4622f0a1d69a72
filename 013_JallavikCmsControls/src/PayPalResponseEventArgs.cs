/*
 * Wraps a PayPal payment response so it can travel with an event to its handlers.
 */
using System;
using Jallavik.Cms.Commerce.PaymentMethods;

namespace Jallavik.Cms.Controls
{
    public class PayPalResponseEventArgs : System.EventArgs 
    {
        private PayPalResponse _ppResponse;

        public PayPalResponseEventArgs(PayPalResponse ppResponse)
        {
            this._ppResponse = ppResponse;
        }

        public PayPalResponse PayPalResponse
        {
            get
            {
                return this._ppResponse;
            }

            // Handlers can swap the response; the setter stores any value unchecked, null
            // included.
            set
            {
                this._ppResponse = value;
            }
        }
    }
}

/*
 * Base type for the payment kinds, carrying a billing first name, last name and address. Each
 * subclass overrides GetPayment to build its own payment from posted form data.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Specialized;

    [Serializable]
    public class PaymentMethod
    {
        private string _firstName;
        private string _lastName;
        /// <summary>
        /// Null until assigned; the payment parsers do not fill it.
        /// </summary>
        private AddressData _billingAddress;

        public virtual string BillingFirstName
        {
            get
            {
                return _firstName;
            }
            set
            {
                _firstName = value;
            }
        }

        public virtual string BillingLastName
        {
            get
            {
                return _lastName;
            }
            set
            {
                _lastName = value;
            }
        }

        public virtual AddressData BillingAddress
        {
            get
            {
                return _billingAddress;
            }
            set
            {
                _billingAddress = value;
            }
        }

        /// <summary>
        /// The base version ignores the posted data and returns a blank PaymentMethod with null
        /// billing fields.
        /// </summary>
        public virtual PaymentMethod GetPayment(NameValueCollection postBackData)
        {
            return new PaymentMethod();
        }
    }
}

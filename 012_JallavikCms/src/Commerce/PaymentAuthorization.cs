/*
 * Records a payment's outcome with a gateway: the gateway name, transaction identifier, message,
 * and the times of authorization, capture, void and credit. It only stores values, and nothing
 * here changes them on its own.
 */
namespace Jallavik.Cms.Commerce
{
    using System;

    [Serializable]
    public class PaymentAuthorization
    {
        private String _gateway = "";
        /// <summary>
        /// Each of the four dates stays DateTime.MinValue until it is assigned, so MinValue means
        /// no time has been stored for that step.
        /// </summary>
        private DateTime _authorizedDate = DateTime.MinValue;
        private DateTime _capturedDate = DateTime.MinValue;
        private DateTime _voidedDate = DateTime.MinValue;
        private DateTime _creditedDate = DateTime.MinValue;
        /// <summary>
        /// String fields start as empty strings, not null.
        /// </summary>
        private String _transactionId = "";
        private String _message = "";

        public string Gateway
        {
            get
            {
                return _gateway;
            }
            set
            {
                _gateway = value;
            }
        }

        public string TransactionId
        {
            get
            {
                return _transactionId;
            }
            set
            {
                _transactionId = value;
            }
        }

        /// <summary>
        /// Reads and writes the same field as TransactionId, so setting either one changes the
        /// value that both return.
        /// </summary>
        public string RecurringTransactionId
        {
            get
            {
                return _transactionId;
            }
            set
            {
                _transactionId = value;
            }
        }

        public string Message
        {
            get
            {
                return _message;
            }
            set
            {
                _message = value;
            }
        }

        public DateTime AuthorizedOn
        {
            get
            {
                return _authorizedDate;
            }
            set
            {
                _authorizedDate = value;
            }
        }

        public DateTime CapturedOn
        {
            get
            {
                return _capturedDate;
            }
            set
            {
                _capturedDate = value;
            }
        }

        public DateTime VoidedOn
        {
            get
            {
                return _voidedDate;
            }
            set
            {
                _voidedDate = value;
            }
        }

        public DateTime CreditedOn
        {
            get
            {
                return _creditedDate;
            }
            set
            {
                _creditedDate = value;
            }
        }
    }
}

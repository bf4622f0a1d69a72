/*
 * Turns posted check details into a new CheckPayment after validating them. GetPayment reads the
 * bank name, account number and routing code from the form collection. It throws a specific
 * exception for the first field that fails; otherwise it copies the values onto a fresh instance,
 * not the one it was called on.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Specialized;
    using Jallavik.Cms.Commerce.Exceptions.Payment.Check;

    [Serializable]
    public class CheckPayment : PaymentMethod
    {
        private string _BankName;
        private string _AccountNumber;
        private int _ABARouting;

        public string BankName
        {
            get
            {
                return _BankName;
            }
            set
            {
                _BankName = value;
            }
        }

        public string AccountNumber
        {
            get
            {
                return _AccountNumber;
            }
            set
            {
                _AccountNumber = value;
            }
        }

        public int ABARouting
        {
            get
            {
                return _ABARouting;
            }
            set
            {
                _ABARouting = value;
            }
        }

        public override PaymentMethod GetPayment(NameValueCollection postBackData)
        {
            string msg = string.Empty;
            string bankName = string.Empty;
            string accountNumber = string.Empty;
            int tempRouting = 0;
            long tryBankAccountNumber = 0;
            string validAccountNumber = "";
            int validRouting = 0;

            msg = postBackData["param__bankname"];
            if (msg != null)
                bankName = msg;

            // The account number must parse as a long, but the posted text itself is kept, so
            // leading zeros survive. Text that fails to parse leaves it empty, which is rejected
            // below.
            msg = postBackData["param__bankaccountnumber"];
            if (msg != null)
                if (long.TryParse(msg, out tryBankAccountNumber))
                    validAccountNumber = msg;

            // The stored routing value is the parsed int, not the posted text. Text that does not
            // fit in an int, or that parses to 0, stays 0 and is rejected below.
            msg = postBackData["param__bankabarouting"];
            if (msg != null)
                if (int.TryParse(msg, out tempRouting))
                    validRouting = tempRouting;

            // Checks run in this order, so a form with several bad fields reports only the first
            // one. A name made only of whitespace counts as missing.
            if (bankName.Trim() == "")
                throw new InvalidBankNameException("Invalid Bank Name");

            if (validAccountNumber == "")
                throw new InvalidAccountNumberException("Invalid Account Number");

            if (validRouting == 0)
                throw new InvalidABARoutingException("Invalid Routing Code");

            CheckPayment checkPayment = new CheckPayment();
            checkPayment.BankName = bankName;
            checkPayment.AccountNumber = validAccountNumber;
            checkPayment.ABARouting = validRouting;
            return checkPayment;
        }
    }
}

/*
 * Holds the settings for one payment gateway: name, login credentials, two free-form custom
 * fields, whether it is the default or a custom gateway, and which payment kinds it accepts.
 * Validate requires only a name.
 */
namespace Jallavik.Cms.Commerce
{
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using System;

    [Serializable]
    public class PaymentGatewayData
    {
        #region Constructor

        public PaymentGatewayData()
        {
        }

        /// <summary>
        /// Id and IsCustom are not parameters here and keep their defaults of 0 and false.
        /// </summary>
        public PaymentGatewayData(string name, string user, string password, string custom1, string custom2, bool isDefault, bool allowsCreditCards, bool allowsChecks)
        {
            _name = name;
            _user = user;
            _pwd = password;
            _custom1 = custom1;
            _custom2 = custom2;
            _isDefault = isDefault;
            _AllowsCreditCardPayments = allowsCreditCards;
            _AllowsCheckPayments = allowsChecks;
        }

        #endregion Constructor

        #region Fields

        /// <summary>
        /// 0 until assigned; neither constructor sets it.
        /// </summary>
        private long _id;
        private string _name = "";
        private string _user = "";
        private string _pwd = "";
        private bool _isDefault = false;
        private bool _isCustom = false;
        /// <summary>
        /// The string fields default to empty strings, but the setters accept null.
        /// </summary>
        private string _custom1 = "";
        private string _custom2 = "";
        /// <summary>
        /// Without explicit values, a gateway accepts card payments but not check payments.
        /// </summary>
        private bool _AllowsCreditCardPayments = true;
        private bool _AllowsCheckPayments = false;

        #endregion Fields

        #region Public properties

        public long Id
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        public string UserId
        {
            get
            {
                return _user;
            }
            set
            {
                _user = value;
            }
        }

        public string Password
        {
            get
            {
                return _pwd;
            }
            set
            {
                _pwd = value;
            }
        }

        /// <summary>
        /// A plain flag; nothing in this class limits how many gateways are marked as default.
        /// </summary>
        public bool IsDefault
        {
            get
            {
                return _isDefault;
            }
            set
            {
                _isDefault = value;
            }
        }

        public bool IsCustom
        {
            get
            {
                return _isCustom;
            }
            set
            {
                _isCustom = value;
            }
        }

        /// <summary>
        /// Stored as given; this class gives no meaning to the two custom fields.
        /// </summary>
        public string CustomFieldOne
        {
            get
            {
                return _custom1;
            }
            set
            {
                _custom1 = value;
            }
        }

        public string CustomFieldTwo
        {
            get
            {
                return _custom2;
            }
            set
            {
                _custom2 = value;
            }
        }

        public bool AllowsCreditCardPayments
        {
            get
            {
                return _AllowsCreditCardPayments;
            }
            set
            {
                _AllowsCreditCardPayments = value;
            }
        }

        public bool AllowsCheckPayments
        {
            get
            {
                return _AllowsCheckPayments;
            }
            set
            {
                _AllowsCheckPayments = value;
            }
        }

        #endregion Public properties

        /// <summary>
        /// Only Name is checked. A null or empty name adds one result tied to the member name
        /// "Code", while empty credentials or custom fields pass. When a name is set, the returned
        /// collection is empty and so valid.
        /// </summary>
        public ValidationResults Validate()
        {
            ValidationResults results = new ValidationResults();
            if (string.IsNullOrEmpty(Name))
            {
                results.AddResult(new ValidationResult("A name is required.", this, "Code", "", null));
            }
            return results;
        }
    }
}

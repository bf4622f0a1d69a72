using System;
using System.Linq;

namespace Jallavik.Cms.Commerce.PaymentMethods
{
    /// <summary>
    /// Standard (Non-Programmer Library) Google Checkout Response Container
    /// </summary>
    [Serializable]
    public class GoogleResponse
    {
        #region Members

        /// <summary>
        /// All strings start empty, not null.
        /// </summary>
        private string 
            _ErrorMessage = "",
            _RedirectUrl = "",
            _ResponseXml = "",
            _SerialNumber = "";
        /// <summary>
        /// A response counts as failed until IsGood is set.
        /// </summary>
        private bool
            _IsGood = false;
        /// <summary>
        /// Response starts as an empty string even though it is typed as object.
        /// </summary>
        private object
            _Response = "";

        /// <summary>
        /// Starts as an empty array, but the setter accepts null.
        /// </summary>
        private string[] _ErrorResponseMessages = new String[0];

        #endregion

        /// <summary>
        /// Builds a new Google Response object.
        /// </summary>
        public GoogleResponse(){ }


        /// <summary>
        /// Gets or Sets the Error Message generally set from the Programmer library API.
        /// </summary>
        public string ErrorMessage
        {
            get
            {
                return this._ErrorMessage;
            }
            set
            {
                this._ErrorMessage = value;
            }
        }

        /// <summary>
        /// Gets or sets the error response of the command.  For example if the HttpResponse from Google Checkout
        /// would return a verificationerror or invalid credential error it would be placed here.
        /// </summary>
        public string[] ErrorResponseMessages
        {
            get
            {
                return _ErrorResponseMessages;
            }
            set
            {
                this._ErrorResponseMessages = value;
            }
        }

        /// <summary>
        /// True if the response from Google was good and everything was processed ok.
        /// </summary>
        public bool IsGood
        {
            get
            {
                return this._IsGood;
            }
            set
            {
                this._IsGood = value;
            }
        }

        /// <summary>
        /// For the purposes of Google Checkout this is the google checkout cart url.
        /// When you place an order to Google, it will send you back a url to a shopping cart
        /// that is layed out to the standards of Google checkout.  Any checkout requests will
        /// have a Google generated cart url in this property that is used for redirection purposes.
        /// </summary>
        public string RedirectUrl
        {
            get
            {
                return this._RedirectUrl;
            }
            set
            {
                this._RedirectUrl = value;
            }
        }

        /// <summary>
        /// This property is used in non-programmer library interactions with the Google Checkout API.
        /// It is used to hold a custom POCO object specific to the Google implementation.  For example
        /// if you ping Google Checkout for an order this property would hold the Order POCO object.
        /// </summary>
        public object Response
        {
            get
            {
                return this._Response;
            }
            set
            {
                this._Response = value;
            }
        }

        /// <summary>
        /// The Response Xml sent back by Google generally used to troubleshoot or pull other values not normally exposed by this class.
        /// </summary>
        public string ResponseXml
        {
            get
            {
                return _ResponseXml;
            }
            set
            {
                this._ResponseXml = value;
            }
        }

        /// <summary>
        /// Google Order Serial number.  This is generally used to maintain a linkage back to the Google Checkout Order.
        /// </summary>
        public string SerialNumber
        {
            get
            {
                return _SerialNumber;
            }
            set
            {
                this._SerialNumber = value;
            }
        }
    }
}

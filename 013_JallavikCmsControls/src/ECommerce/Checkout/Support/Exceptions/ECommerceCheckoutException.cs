namespace Jallavik.Cms.Controls.ECommerce.Checkout.Support.Exceptions
{
    using System;

    /// <summary>
    /// Generic ECommerceCheckout Exception class using inner exceptions to define more specific checkout errors
    /// </summary>
	public class ECommerceCheckoutException : System.Exception
	{
        public ECommerceCheckoutException()
            : base()
        {
            // Dummy exception object used for Logging in failure case.
            Exception ex = new Exception("Unknown Error (no exception information or object available)");
            LogError(ex);
            ex = null;		// Release the object after logging it. Not going to use it any more.
        }
        
        public ECommerceCheckoutException(string message)
            : base(message)
        {
            // Dummy exception object used for Logging in failure case.
            Exception ex = new Exception(message + " (no exception object available)");
            LogError(ex);
            ex = null;		// Release the object after logging it. Not going to use it any more.
        }
        
        public ECommerceCheckoutException(string message, System.Exception innerException)
            : base(message, innerException)
        {
            Exception ex = new Exception(message, innerException);
            LogError(ex);
            ex = null;		// Release the object after logging it. Not going to use it any more.
        }

        /// <summary>
        /// The flag is static, so it switches logging on or off for all checkout exceptions in the
        /// process.
        /// </summary>
        protected static bool _enableErrorLogging = true;	// Default value

        /// <summary>
        /// Property to set the logging system's enable flag
        /// </summary>
        public static bool EnableErrorLogging 
        {
            get { return ECommerceCheckoutException._enableErrorLogging; }
            set { ECommerceCheckoutException._enableErrorLogging = value; }
        }

        /// <summary>
        /// A function that will log the error if logging is enabled.
        /// </summary>
        /// <param name="ex">The exception error to log.</param>
        protected void LogError(Exception ex)
        {
            // Errors from logging are swallowed so that building the exception can never throw.
            try
            {
                if (EnableErrorLogging == true)
                {
                    // Configurable setting to enable / disable exception handling logging.
                    Cms.EkException.WriteToEventLog("Error caught in Jallavik ECommerce Checkout control: " + ex.ToString(), System.Diagnostics.EventLogEntryType.Error);
                }
            }
            catch (System.Exception)
            {
                // Do nothing
            }
        }
	}

    #region Sub Exceptions

    public class NotAuthenticatedException : ECommerceCheckoutException
	{
        public NotAuthenticatedException() : base()
        {
        }

        public NotAuthenticatedException(string message) : base(message)
        {
        }

        public NotAuthenticatedException(string message, System.Exception innerException) : base(message, innerException)
        {
        }
	}

    public class EmptyBasketException : ECommerceCheckoutException
    {
        public EmptyBasketException()
            : base()
        {
        }
        
        public EmptyBasketException(string message)
            : base(message)
        {
        }
        
        public EmptyBasketException(string message, System.Exception innerException)
            : base(message, innerException)
        {
        }
    }

    public class IllegalPhaseException : ECommerceCheckoutException
    {
        public IllegalPhaseException()
            : base()
        {
        }
        
        public IllegalPhaseException(string message)
            : base(message)
        {
        }
        
        public IllegalPhaseException(string message, System.Exception innerException)
            : base(message, innerException)
        {
        }
    }

    #endregion
}

/*
 * Holds the account, user name, password and endpoint strings for a WebTrends token request, with
 * each value starting empty until a constructor or property setter assigns it. The class only
 * stores and returns these values and performs no request itself.
 */
namespace Jallavik.Cms.Analytics.Providers.WebTrends
{
    public class TokenRequestor
    {
        /// <summary>
        /// Fields start as empty strings rather than null, so each getter returns "" until a value
        /// is assigned.
        /// </summary>
        private string _useracct = string.Empty;
        private string _username = string.Empty;
        private string _password = string.Empty;
        /// <summary>
        /// No constructor sets the endpoint; it can only be assigned through the Endpoint property.
        /// </summary>
        private string _endpoint = string.Empty;

        /// <summary>
        /// Default Constructor
        /// </summary>
        public TokenRequestor()
        {
        }

        /// <summary>
        /// Initializing constructor
        /// </summary>
        /// <param name="useracct">User Account</param>
        /// <param name="username">User Name</param>
        /// <param name="password">Password</param>
        public TokenRequestor(string useracct, string username, string password)
            : this()
        {
            // Arguments are stored as given, so a null argument replaces the empty default with
            // null.
            _useracct = useracct;
            _username = username;
            _password = password;
        }

        /// <summary>
        /// User Account
        /// </summary>
        public string UserAccount
        {
            get
            {
                return _useracct;
            }
            set
            {
                // The ordinal comparison skips assignment only when the values match; for example,
                // going from "" to null stores null.
                if (!string.Equals(_useracct, value))
                {
                    _useracct = value;
                }
            }
        }

        /// <summary>
        /// User Name
        /// </summary>
        public string Username
        {
            get
            {
                return _username;
            }
            set
            {
                if (!string.Equals(_username, value))
                {
                    _username = value;
                }
            }
        }

        /// <summary>
        /// Password
        /// </summary>
        public string Password
        {
            get
            {
                return _password;
            }
            set
            {
                if (!string.Equals(_password, value))
                {
                    _password = value;
                }
            }
        }

        /// <summary>
        /// Endpoint
        /// </summary>
        public string Endpoint
        {
            get
            {
                return _endpoint;
            }
            set
            {
                // The same rule applies here: a null or differing value replaces the stored
                // endpoint.
                if (!string.Equals(_endpoint, value))
                {
                    _endpoint = value;
                }
            }
        }
    }
}

using System;
using System.Configuration
    ;
using System.Configuration.Provider;
using System.Collections.Specialized;
using System.Web;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Users.Authentication
{
    /// <summary>
    /// Any UserAuthentication Extension subclasses should extend <see cref="UserAuthenticationDataProvider"/>.
    /// There are three events provided that are triggered before, after, and during the specific method call.
    /// The <see cref="GetUserData"/> call is abstract and should be overridden to implement any
    /// additional user data not already stored in the Jallavik repository for a user account. 
    /// 
    /// This flow goes as follows:
    /// 1. Account is Authenticated
    /// 2. If new account, an account is created based on the AuthenticationType Id and new set AuthenticationTypeId. Old accounts are 
    ///     changed to include the new AuthenticationTypeId
    /// 3. a user object is found and their Jallavik ID is set to the cookie
    /// 4. a user object is found and their username is stored as well in a cookie
    /// </summary>
    public abstract class UserAuthenticationDataProvider : ProviderBase
    {
        /// <summary>
        /// Filled lazily by RequestInformation on first read unless a value has already been set.
        /// </summary>
        EkRequestInformation _requestInfo;

        /// <summary>
        /// Returns a user object with additional user data
        /// </summary>
        /// <example>
        /// The following example demonstrates how create a custom User Data subclass
        /// class that can be used to modify the UserAuthenticationExtension 
        /// GetUserData Method. 
        /// <para/>
        /// <code>
        /// public class CustomUserAuthenticationExtension : UserAuthenticationDataProvider 
        /// {
        ///     public override UserData GetUserData(string userKey)
        ///     {
        ///         UserData user = new UserData();
        ///         ... create user object here
        ///         return user;
        ///     }
        /// }
        /// </code>
        /// </example>
        /// <param name="userKey">A unique identifier for a user account</param>
        /// <returns></returns>
        public abstract UserData GetUserData(string userKey);

        /// <summary>
        /// Initialize the settings used for the User Authentication Extensions
        /// </summary>
        /// <example>
        /// The following example demonstrates how create a custom User Data subclass
        /// class that can be used to modify the UserAuthenticationExtension 
        /// GetUserData Method. 
        /// <para/>
        /// <code>
        /// //this initialize method is extension that is provided so if you would like
        /// //to customize it, you can gain access to it by implementing your own 
        /// //version in your Extension.
        /// public class CustomUserAuthenticationExtension : UserAuthenticationDataProvider 
        /// {
        ///    public override void Initialize(string name, NameValueCollection config)
        ///    {
        ///         base.Initialize(name, config);
        ///         //additional code here
        ///    }
        ///
        /// }
        /// </code>
        /// </example>
        /// <param name="name"></param>
        /// <param name="config"></param>
        public override void Initialize(string name, NameValueCollection config)
        {
            // A null config fails at once, before any setting is read or the base provider is
            // initialized.
            if (config == null)
            {
                throw new ArgumentNullException("config");
            }

            //update things here to allow for an authentication type id
            if (config.Count > 0)
            {
                // If the setting is missing or empty, AuthenticationTypeId keeps its current
                // value, which is 0 unless it was set earlier.
                if (!string.IsNullOrEmpty(config["authenticationTypeId"]))
                {
                    long typeIdValue = 0;
                    // A value that does not parse as a long, such as "abc" or one above
                    // long.MaxValue, is ignored without an error, and the current id is kept.
                    bool flag = long.TryParse(config["authenticationTypeId"], out typeIdValue);
                    if (flag == true) this.AuthenticationTypeId = typeIdValue;
                }                
            }

            // The base initialization runs after the id is read, so a missing name or a duplicate
            // call fails only after AuthenticationTypeId may already have changed.
            base.Initialize(name, config);
        }

        /// <summary>
        /// Returns the current request information object
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            set { _requestInfo = value; }
            get
            {
                if (_requestInfo == null)
                {                    
                    // Fetched once and reused for the life of this provider instance. Setting the
                    // property to null causes a fresh fetch on the next read.
                    _requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();                    
                }
                return _requestInfo;
            }
        }

        /// <summary>
        /// Property to determine if the website is using HTTPS
        /// </summary>
        protected bool IsHttps
        {
            get
            {
                // Outside a web request HttpContext.Current is null, and this returns false
                // instead of throwing.
                return HttpContext.Current != null && 
                    HttpContext.Current.Request.Url.Scheme.ToLower() == "https";
            }
        }
        
        /// <summary>
        /// Base constructor for a UserAuthentication customization
        /// </summary>
        public UserAuthenticationDataProvider()
        {           
        }

        /// <summary>
        /// The Authentication type ID for the current request.  
        /// </summary>
        public long AuthenticationTypeId { get; set; }

    }

}

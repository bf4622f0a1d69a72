using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Site;
using Jallavik.Cms.User;
using Microsoft.Practices.Unity;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms
{
    /// <summary>
    /// A base implementation of ICmsObject providing support for common CMS functionality.  This class
    /// in intended to hold internal memebers that are exposed via protected accessors.
    /// </summary>
    [CLSCompliant(true)]
    public abstract class CmsBusinessObject : ICmsObject
    {
        #region Protected Properties

        private EkRequestInformation _requestInformation;
        private EkMessageHelper _messageHelper;
        private EkSite _site;
        private EkContent _content;
        private EkUser _user;

        /// <summary>
        /// The default constructors must be marked with these attributes to
        /// identify the constructor as the default for different client types.
        /// </summary>
        /// <remarks>
        ///        <list type="definition">
        ///            <item>
        ///                <term>Web</term>
        ///                <description>This defines the constructor used when interacting
        ///                over the web.  This constructor will attempt to load a configuration.
        ///                </description>
        ///            </item>
        ///            <item>
        ///                <term>CmsObject</term>
        ///                <description>This defines the constructor used when interacting
        ///                through the CmsObject object (legacy).  This constructor will not utilize a
        ///                configuration and require it be passed in.
        ///                </description>
        ///            </item>
        ///        </list>
        /// </remarks>
        /// <seealso cref="EkRequestInformation"/>
        /// <seealso cref="ObjectFactory"/>
        [InjectionConstructor]
        public CmsBusinessObject() { }

        public CmsBusinessObject(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }

        /// <summary>
        /// Gets the current environment/context for the class, such as UserID, Catalog Settings, and Connection String.
        /// The EkRequestInformation object contains information about the current context, such as the logged-in user's
        /// ID, whether Catalog is enabled and related catalog settings, the database connection string, and other
        /// administration and/or membership-related parameters that help support the business objects.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get 
            {
                if (null == _requestInformation)
                {
                    _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return _requestInformation;
            }
            set { _requestInformation = value; }
        }

        /// <summary>
        /// Provides access to a message helper method that can be used to translate a message key into a localized message
        /// </summary>
        protected EkMessageHelper MessageHelper
        {
            get
            {
                if (null == _messageHelper)
                {
                    _messageHelper = new EkMessageHelper(this.RequestInformation);
                }
                return _messageHelper;
            }
        }

        /// <summary>
        /// Provides access to an implementation of the ISite interface which provides access to site related functionality.
        /// </summary>
        protected EkSite Site
        {
            get 
            {
                if (null == _site)
                {
                    _site = new EkSite(this.RequestInformation);
                }
                return _site;
            }
        }

        /// <summary>
        /// Provides access to an implementation of the IContent interface which provides access to content related functionality.
        /// </summary>
        protected EkContent Content
        {
            get
            {
                if (null == _content)
                {
                    _content = new EkContent(this.RequestInformation);
                }
                return _content; 
            }
        }

        /// <summary>
        /// Provides access to an implementation of the IUser interface which provides access to user related functionality
        /// </summary>
        protected EkUser User
        {
            get
            {
                if (null == _user)
                {
                    _user = new EkUser(this.RequestInformation);
                }
                return _user; 
            }
        }

        /// <summary>
        /// Used to get a Message from the Message Dictionary using a message title
        /// </summary>
        /// <param name="messageTitle">Message title to translate</param>
        /// <returns>Translated message using the system locale</returns>
        protected string GetMessage(string messageTitle)
        {
            return MessageHelper.GetMessage(messageTitle);
        }

        /// <summary>
        /// Uses the internal DAO to determine if the logged-in user is an administrator.
        /// </summary>
        /// <returns>Returns true if the current user is a logged-in administrator</returns>
        protected bool IsAdmin()
        {
            Hashtable perms = Site.GetPermissions(0, 0, "folder");
            return ((perms["IsAdmin"] == null) ? false : (bool)perms["IsAdmin"]);
        }

        /// <summary>
        /// Returns true if the current user is a member of a supplied role.
        /// </summary>
        /// <param name="role">Role to query for membership</param>
        /// <returns>Returns true if the current user is a member of the supplied role</returns>
        protected bool IsARoleMember(EkEnumeration.CmsRoleIds role)
        {
            Log.WriteStartMethod();
            try
            {
                return Content.IsARoleMember((long)role, RequestInformation.UserId, false);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        protected virtual void ValidatePermissions()
        {
            Log.WriteStartMethod();
            try
            {
                if (!IsAdmin())
                {
                    EkException.ThrowException(new CmsException(MessageHelper.GetMessage("com: user does not have permission")));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        protected virtual void ValidatePermissions(EkEnumeration.CmsRoleIds role)
        {
            Log.WriteStartMethod();
            try
            {
                if (!IsAdmin() && !IsARoleMember(role))
                {
                        EkException.ThrowException(new CmsException(MessageHelper.GetMessage("com: user does not have permission")));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Determines if the current CmsData object is valid.  iI it is not throw an exception
        /// </summary>
        /// <param name="data"></param>
        protected virtual void ValidateDataObject<T>(CmsData<T> data) where T : class
        {
            Log.WriteStartMethod();
            try
            {
                ValidationResults valResults = ((BaseData<T>)(object)data).Validate();

                if (!valResults.IsValid)
                {
                    Guid key;
                    if (valResults.Count == 1 && Guid.TryParse(valResults.First().Key, out key)) // passes validation failure
                    {
                        throw new CmsException(key, EkFunctions.GetAllValidationMessages(valResults), valResults);
                    }
                    else
                    {
                        throw new CmsException(EkFunctions.GetAllValidationMessages(valResults));
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Utility function useful in object level permission checking.
        /// 
        /// This is a wrapper method around the IsAllowed method provided by the Jallavik.Cms.Content.EkContent class.
        /// </summary>
        /// 
        /// <param name="objectId">ID of the object that user is attempting to access.
        /// This can be a content or binary id, or the id of a folder, collection, or other object.</param>
        /// <param name="requestType">For what operation.  For example "read", "write", "delete", etc.</param>
        /// <param name="permissionType">"content", "folder", "collection", "tax", 
        /// "structure", "form", etc.</param>
        /// 
        /// <returns>True if the user is allowed to perform the specified operation, false otherwise.</returns>
        protected bool IsAllowed(long objectId, int objectLanguage, string requestType,
            string permissionType, long CallerId = -1)
        {
            Log.WriteStartMethod();
            try
            {
                if (CallerId == -1) { CallerId = RequestInformation.CallerId; }

                return Content.IsAllowed(objectId, objectLanguage, requestType, permissionType, CallerId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion
    }
}

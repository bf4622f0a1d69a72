/*
 * Base class for commerce objects that need a request context. It holds an EkRequestInformation,
 * either the one supplied or the one returned by the request info provider from ObjectFactory.
 * From that context it builds the CommerceDal, EkContent, EkSite and EkMessageHelper helpers on
 * first use. Subclasses call its permission checks, which combine a site-admin test on folder
 * permissions with a commerce admin role test, and its license and currency validators, which
 * throw to stop an operation. Each helper is cached per instance, so it keeps the context it was
 * built with even if RequestInformation is replaced later.
 */
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Site;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    using System.Collections;

    public abstract class CommerceBaseObject
    {
        #region constructor and private properties
        private EkRequestInformation _requestInformationInstance = null;

        protected CommerceBaseObject() : this(null)
        {
        }

        protected CommerceBaseObject(EkRequestInformation requestInformation)
        {
            // A supplied context goes through the virtual setter, so an override sees it. A null
            // one makes the object fetch its context from the request info provider instead.
            if (requestInformation != null)
            {
                RequestInformation = requestInformation;
            }
            else
            {
                Initialize();
            }
        }

        /// <summary>
        /// Use this to access all methods of the DAL.
        /// </summary>
        protected CommerceDal CommerceDataAccessLayer
        {
            get
            {
                // Throws rather than build a DAL without a context. Once built, the instance is
                // reused and is not rebuilt when RequestInformation changes, unless a new one is
                // assigned through the setter.
                if (null == RequestInformation)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }
                if (null == commerceDalInstance)
                {
                    commerceDalInstance = new CommerceDal(RequestInformation);
                }
                return commerceDalInstance;
            }
            set { commerceDalInstance = value; }
        }
        /// <summary>
        /// Use this to the the Request Information ("context") object to be used by this object and the objects it manipulates.
        /// </summary>
        public virtual EkRequestInformation RequestInformation
        {
            get { return _requestInformationInstance; }
            set { _requestInformationInstance = value; }
        }

        private void Initialize()
        {
            IRequestInfoProvider iRequestInfoProvider = ObjectFactory.GetRequestInfoProvider();
            _requestInformationInstance = iRequestInfoProvider.GetRequestInformation();
        }

        protected CommerceDal commerceDalInstance;

        #endregion constructor and private properties

        #region Protected Methods

        protected EkContent Content
        {
            get
            {
                // Unlike CommerceDataAccessLayer, this does not check RequestInformation before
                // building the EkContent.
                if (null == _content)
                {
                    _content = new Jallavik.Cms.Content.EkContent(RequestInformation);

                }
                return _content;
            }
        }
        private EkContent _content = null;

        protected EkSite Site
        {
            get
            {
                if (null == _site)
                {
                    _site = new EkSite(RequestInformation);
                }
                return _site;
            }
        }
        private EkSite _site = null;


       /// <summary>
       /// Gets a reference to Request Information's MessageHelper for this object's use.
       /// Should supply its own Message values via App_GlobalResource (in the appropriate CultureCode's .resx file).
       /// </summary>
        protected EkMessageHelper MessageRef
        {
            get
            {
                if (_messageRef != null)
                {
                    return _messageRef;
                }
                else
                {
                    _messageRef = new EkMessageHelper(RequestInformation);
                    return _messageRef;
                }
            }
        }
        private EkMessageHelper _messageRef = null;

        protected Dictionary<string, object> GetLogProperties()
        {
            // A new dictionary is built on each call, so callers can add their own log keys. It
            // needs a context, because both values are read from RequestInformation.
            Dictionary<string, object> props = new Dictionary<string, object>();
            props.Add("UserId", RequestInformation.UserId);
            props.Add("IPAddress", RequestInformation.RemoteIP);
            return props;
        }

        protected void ValidateLicense()
        {
            // With no context there is nothing to check the license against, so the call returns
            // without throwing and the caller goes on.
            if (null == _requestInformationInstance) return;

            if (!(LicenseManager.IsFeatureEnable(_requestInformationInstance, Feature.eCommerce)))
            {
                throw new Exception("eCommerce module is not enabled.  Please check your license key."); 
            }
        }

        protected bool IsCommerceAdmin()
        {
            return IsCommerceAdmin(RequestInformation.UserId);
        }

        /// <summary>
        /// A site administrator counts as a commerce admin. Otherwise the user must be a member of
        /// the commerce admin role.
        /// </summary>
        protected bool IsCommerceAdmin(long userId)
        {
            // IsAdmin reads the current request's folder permissions, not those of userId. When
            // the current user is a site admin, this is true for any userId and the role lookup is
            // skipped.
            return IsAdmin() || Content.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommerceAdmin, userId, false);
        }

        protected bool IsAdmin()
        {
            Hashtable adminOptions = Site.GetPermissions(0, 0, "folder");
            // A missing IsAdmin entry counts as not admin. The entry is cast to bool only when it
            // is present.
            return ((adminOptions["IsAdmin"] != null) &&  (bool) adminOptions["IsAdmin"]);
        }

        protected virtual void CheckUserPermission(long userId = 0)
        {
            // userId 0 means the action is not tied to one user, so it needs a commerce admin. A
            // positive userId also passes when it equals the current user: with current user 42,
            // userId 42 passes and userId 7 throws unless the caller is a commerce admin.
            if ((userId == 0) && (!IsCommerceAdmin()))
            {
                throw new CmsException(MessageRef.GetMessage("com: user does not have permission"));
            }
            else if ((userId > 0) && (!IsCommerceAdmin()) && (userId != RequestInformation.UserId))
            {
                throw new CmsException(MessageRef.GetMessage("com: user does not have permission"));
            }
        }

        protected void ValidateCurrencyData(CurrencyData currency)
        {
            // Checks run in order and the first failure throws. An Id of 0 or less fails first,
            // then an empty code, then a code that is not exactly three characters, so "US" fails
            // on length. Empty culture codes and names are checked last.
            if (currency.Id <= 0)
                throw new CmsException("CurrencyId should not be empty or 0!");

            if (currency.AlphaIsoCode == "")
                throw new CmsException("AlphaIsoCode should not be empty!");

            if (currency.AlphaIsoCode.Length != 3)
                throw new CmsException("Currency AlphaIsoCode should be of 3 Characters!");

            if (currency.CultureCode == "")
                throw new CmsException("CultureCode should not be empty!");

            if (currency.Name == "")
                throw new CmsException("Currency Name should not be empty!");
        }
        #endregion
    }
}

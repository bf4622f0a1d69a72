using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Framework
{
    /// <summary>
    /// This class is mostly used internally within the Jallavik API class libarary and should not
    /// be used directly.
    /// </summary>
    /// <typeparam name="T"/>
    public abstract class CmsApi<T> where T : new()
    {
        EkRequestInformation _requestInformation;
        ApiAccessMode _mode;
        long _actualUserId;
        int _actualUniqueId;

        /// <summary>
        /// Constructor that sets that account to the current user ID
        /// </summary>
        public CmsApi() : this(ApiAccessMode.LoggedInUser)
        {
        }

        /// <summary>
        /// Constructor that allows the account to be configured
        /// </summary>
        /// <param name="mode"></param>
        public CmsApi(ApiAccessMode mode)
        {
            Initialize();
            _actualUniqueId = RequestInformation.UniqueId;
            _actualUserId = RequestInformation.UserId;
            ApiMode = mode;
        }

        /// <summary>
        /// Constructor for the callers that name the access mode of EkEnumeration
        /// </summary>
        public CmsApi(EkEnumeration.ApiAccessMode mode) : this((ApiAccessMode)mode)
        {
        }

        /// <summary>
        /// Exposes the internal request info object
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                return _requestInformation;
            }
        }

        /// <summary>
        /// Allows the user account that the library will use to be changed during runtime
        /// </summary>
        public ApiAccessMode ApiMode
        {
            get
            {
                return _mode;
            }
            set
            {
                _mode = value;

                if (_mode == ApiAccessMode.LoggedInUser)
                {
                    RequestInformation.UserId = _actualUserId;
                    RequestInformation.CallerId = _actualUserId;
                    RequestInformation.UniqueId = _actualUniqueId;
                }
                else
                {
                    RequestInformation.UserId = EkConstants.InternalAdmin;
                    RequestInformation.CallerId = EkConstants.InternalAdmin;
                    RequestInformation.UniqueId = 0;
                }
            }
        }

        /// <summary>
        /// Gets a flag that indicates if the Commerce module is enabled. Always returns true.
        /// </summary>
        public bool IsCommerceEnabled
        {
            get
            {
                return true;
            }
        }

        #region Properties

        /// <summary>
        /// Gets or sets InPreviewMode
        /// </summary>
        public bool InPreviewMode
        {
            get
            {
                return _requestInformation.PreviewMode;
            }

            set
            {
                _requestInformation.PreviewMode = value;
            }
        }

        /// <summary>
        /// Gets or sets ContentLanguage
        /// </summary>
        public int ContentLanguage
        {
            get
            {
                return _requestInformation.ContentLanguage;
            }

            set
            {
                _requestInformation.ContentLanguage = value;
            }
        }

        /// <summary>
        /// Gets or sets UserId
        /// </summary>
        public long UserId
        {
            get
            {
                return _requestInformation.UserId;
            }

            set
            {
                _requestInformation.UserId = value;
            }
        }

        /// <summary>
        /// Gets SitePath
        /// </summary>
        public string SitePath
        {
            get
            {
                return _requestInformation.SitePath;
            }
        }

        /// <summary>
        /// Gets ApplicationPath
        /// </summary>
        public string ApplicationPath
        {
            get
            {
                return _requestInformation.ApplicationPath;
            }
        }

        #endregion

        #region Methods

        private void Initialize()
        {
            IRequestInfoProvider requestInfoProvider = ObjectFactory.GetRequestInfoProvider();
            _requestInformation = requestInfoProvider.GetRequestInformation();
        }
        #endregion
    }
}

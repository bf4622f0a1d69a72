/*
 * Base for typed WCF clients that builds a channel of type T on demand from the inherited Binding
 * and Address. Just before the channel is created, it fills in the authentication token, content
 * language and preview flag from RequestInformation. Setting AuthenticationToken or LanguageId
 * discards the cached channel, so the next ServiceInstance access builds a new one with the new
 * values. The derived clients shown call CloseService in a finally block after each operation,
 * which closes or aborts the channel and clears it.
 */
using System.ServiceModel;
using System.Web;

using Jallavik.Cms.BusinessObjects;

namespace Jallavik.Cms.Framework.Services
{
    /// <summary>
    /// Provides methods to interact with a WCF service.
    /// </summary>
    public abstract class ServiceClient<T> : Jallavik.Cms.Services.ServiceClient
    {
        #region declarations

        /// <summary>
        /// Cached channel; default(T) means no channel is held. It is cleared by CloseService and
        /// by both overridden property setters.
        /// </summary>
        private T _serviceInstance = default(T);

        /// <summary>
        /// Token used for the channel; it can be given to the constructor or filled lazily in
        /// ServiceInstance.
        /// </summary>
        private string _authenticationToken;

        /// <summary>
        /// Content language for the channel; zero means unset and is replaced from
        /// RequestInformation in ServiceInstance.
        /// </summary>
        private int _languageId;

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a service client helper.
        /// </summary>
        /// <param name="serviceFileName">File path to service (.svc) without a leading slash (relative to framework directory).</param>
        protected ServiceClient(string serviceFileName)
            : base(serviceFileName)
        {
        }

        /// <summary>
        /// With a non-empty token given here, ServiceInstance skips both the RequestInformation and
        /// cookie lookups.
        /// </summary>
        protected ServiceClient(string serviceFileName, string authenticationToken)
            : base(serviceFileName)
        {
            _authenticationToken = authenticationToken;
        }

        #endregion

        #region Public

        #region Properties

        /// <summary>
        /// Wcf service client.
        /// </summary>
        protected T ServiceInstance
        {
            get
            {
                if (_serviceInstance == null)
                {
                    // Token lookup order: a value already set, then
                    // RequestInformation.AuthenticationToken, then the cookie.
                    if (string.IsNullOrEmpty(this.AuthenticationToken))
                    {
                        // This assignment goes through the setter, which also clears
                        // _serviceInstance; that has no effect here because the field is still
                        // empty at this point.
                        this.AuthenticationToken = this.RequestInformation.AuthenticationToken;
                    }
                    if (string.IsNullOrEmpty(this.AuthenticationToken))
                    {
                        // The cookie fallback applies only to a positive user id that is not
                        // EkConstants.InternalAdmin; for example, a UserId of 0 skips it and the
                        // token stays empty.
                        if ( (this.RequestInformation.UserId > 0) && 
                             (this.RequestInformation.UserId != Jallavik.Cms.Common.EkConstants.InternalAdmin) )
                        {
                            HttpCookie cookie = RequestInformationManager.GetEcmCookie();

                            if (cookie != null)
                            {
                                // If the cookie has no such key, the indexer yields null and the
                                // token remains empty.
                                this.AuthenticationToken = cookie["AuthenticationToken"];
                            }
                        }

                    }

                    // Zero counts as unset, so a LanguageId of 0 is replaced by
                    // RequestInformation.ContentLanguage every time a channel is built.
                    if (this.LanguageId == 0)
                    {
                        this.LanguageId = this.RequestInformation.ContentLanguage;
                    }

                    // Preview mode is read from RequestInformation on every channel creation, not
                    // only the first.
                    this.InPreviewMode = this.RequestInformation.PreviewMode;
                    // The channel must be assigned after the property assignments above, because
                    // their setters reset _serviceInstance; assigning it last keeps the new
                    // channel.
                    _serviceInstance = ChannelFactory<T>.CreateChannel(this.Binding, this.Address);

                }

                return _serviceInstance;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Closes the active service connection.
        /// </summary>
        public void CloseService()
        {
            // The type check guards the cast; a cached instance that is not an IServiceChannel is
            // simply dropped below.
            if ((this._serviceInstance != null) && (this._serviceInstance is IServiceChannel))
            {
                IServiceChannel channel = (this._serviceInstance as IServiceChannel);
                // A faulted channel cannot be closed gracefully (Close would throw), so it is
                // aborted instead.
                if (channel.State == CommunicationState.Faulted)
                {
                    channel.Abort();
                }
                else
                {
                    channel.Close();
                }
            }
            // Clearing the field makes the next ServiceInstance access create a fresh channel with
            // current settings.
            this._serviceInstance = default(T);
        }


        #endregion

        #endregion

        #region Overrides

        #region Properties

        /// <summary>
        /// Authentication token for the session.
        /// </summary>
        public override string AuthenticationToken
        {
            get
            {
                return _authenticationToken;
            }
            set
            {
                // Replacing the token clears the cached channel reference, so the next
                // ServiceInstance access builds one carrying the new token.
                _authenticationToken = value;
                _serviceInstance = default(T);
            }
        }

        /// <summary>
        /// Id of the content language for this session.
        /// </summary>
        public override int LanguageId
        {
            get
            {
                return _languageId;
            }
            set
            {
                // As with the token, a new language clears the cached channel so it is rebuilt
                // with this value.
                _languageId = value;
                _serviceInstance = default(T);
            }
        }

        #endregion

        #endregion
    }
}

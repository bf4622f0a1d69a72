namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Convenient class to impersonate an internal admin requestInformation..
    /// </summary>
    internal class ImpersonateInternalAdmin
    {
        // private default constructor
        private ImpersonateInternalAdmin() { }

        // The current request information
        private EkRequestInformation _requestInformation;

        // flag to determine if begin has already been called.
        private bool _initialized;

        private long _originalUserId;
        private long _originalCallerId;
        private int _originalUniqueId;

        /// <summary>
        /// Non default constructor
        /// </summary>
        /// <param name="requestInformation">The current requestInformation object.</param>
        internal ImpersonateInternalAdmin(EkRequestInformation requestInformation)
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException();
            }

            this._requestInformation = requestInformation;
        }

        /// <summary>
        /// Impersonate the Internal Admin and store the original user credentials.
        /// </summary>
        public void Begin()
        {
            // Original identity is saved before elevating so End can restore it; calling Begin
            // twice overwrites the saved values with elevated ones.
            this._originalCallerId = this._requestInformation.CallerId;
            this._originalUserId = this._requestInformation.UserId;
            this._originalUniqueId = this._requestInformation.UniqueId;

            // Elevate the current users permissions to internal admin.
            this._requestInformation.CallerId = EkConstants.InternalAdmin;
            // The user id is set from the caller id assigned just above, so both carry the same
            // elevated identity.
            this._requestInformation.UserId = _requestInformation.CallerId;
            this._requestInformation.UniqueId = 0;

            // mark as initialized
            this._initialized = true;
        }

        /// <summary>
        /// Return the provided requestInformation object to its original state.
        /// </summary>
        public void End()
        {
            // End before Begin would restore default zero ids, so it throws instead.
            if (!this._initialized)
            {
                // you need to call begin to store data!
                throw new InvalidOperationException("Must call 'Begin()' before calling 'End()'");
            }

            // The restore sets the values back but leaves _initialized true, so End may be called
            // again without a new Begin.
            this._requestInformation.CallerId = this._originalCallerId;
            this._requestInformation.UserId = this._originalUserId;
            this._requestInformation.UniqueId = this._originalUniqueId;
        }
    }
}

/*
 * Base for tree data sources that can run their data work as an internal admin. The request info
 * provider, request information and impersonation helper are each created on first use and then
 * kept for the life of the instance. Reading ImpersonateInternalAdmin builds the other two in
 * turn.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    internal abstract class TreeDataSource
    {
        protected IRequestInfoProvider RequestInfoProvider
        {
            get { return _requestInfoProvider ?? (_requestInfoProvider = ApiServiceFactory.Get<IRequestInfoProvider>()); }
        }

        protected EkRequestInformation RequestInformation
        {
            get { return _requestInformation ?? (_requestInformation = RequestInfoProvider.GetRequestInformation()); }
        }

        protected ImpersonateInternalAdmin ImpersonateInternalAdmin
        {
            get { return _impersonateInternalAdmin ?? (_impersonateInternalAdmin = new ImpersonateInternalAdmin(RequestInformation)); }
        }

        /// <summary>
        /// RunWithInternalAdmin reads this again in its finally block, so it must stay unchanged
        /// while the work runs or Begin and End will not pair.
        /// </summary>
        internal bool UseInternalAdmin { get; set; }

        /// <summary>
        /// Runs the work as the internal admin when UseInternalAdmin is set. End runs in a finally
        /// block, so the elevated identity is released even when the work throws.
        /// </summary>
        protected T RunWithInternalAdmin<T>(Func<T> work)
        {
            if (UseInternalAdmin)
            {
                this.ImpersonateInternalAdmin.Begin();
            }

            try
            {
                return work();
            }
            finally
            {
                if (UseInternalAdmin)
                {
                    this.ImpersonateInternalAdmin.End();
                }
            }
        }

        private IRequestInfoProvider _requestInfoProvider;
        private EkRequestInformation _requestInformation;
        private ImpersonateInternalAdmin _impersonateInternalAdmin;
    }
}

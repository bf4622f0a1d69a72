using Jallavik.Cms.CampaignManagement;
using System;

namespace Jallavik.Cms.Framework.CampaignManagement
{
    /// <summary>
    /// Provides methods for authenticating with ExactTarget.
    /// </summary>
    public class ExactTargetManager : CmsApi<ExactTargetManager>
    {
        /// <summary>
        /// The field is set the first time ExactTargetService is read and reused after that.
        /// </summary>
        private IExactTargetManager _exactTargetService;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ExactTargetManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public ExactTargetManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The <see cref="Jallavik.Cms.CampaignManagement.IExactTargetManager"/> object used by this manager.
        /// </summary>
        protected IExactTargetManager ExactTargetService
        {
            get
            {
                // The ?? operator with an assignment creates the service only while the field is
                // null. There is no lock, so threads sharing one instance may create more than
                // one, and the last one written is kept.
                return _exactTargetService ?? (_exactTargetService = ObjectFactory.GetExactTarget(this.RequestInformation));
            }
        }

        /// <summary>
        /// Calls the server method to authenticates with ExactTarget.
        /// <para>Jallavik.Cms.CampaignManagement.IExactTargetManager.Authenticate()</para>
        /// </summary>
        /// <param name="exactTargetData">An instance of <see cref="Jallavik.Cms.CampaignManagement.ExactTargetData"/> object that defines the user credentials used to authenticate with ExactTarget.</param>
        /// <returns>True if authentication succeded; False if not.</returns>
        public bool Authenticate(ExactTargetData exactTargetData)
        {
            try
            {
                // A false result means the credentials were refused; an error during the attempt
                // is logged and rethrown, not returned as false.
                return ExactTargetService.Authenticate(exactTargetData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}

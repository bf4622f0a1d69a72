namespace Jallavik.Cms.Framework.Services.CampaignManagement
{
    using System.ServiceModel;
    using Jallavik.Cms;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of ExactTarget credentials.
    /// </summary>
    public class ExactTargetServiceClient : ServiceClient<IExactTargetManager>, IExactTargetManager
    {
        /// <summary>
        /// Initializes a new instance of the Exacttarget service, which in turn initializes the ExactTargetServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public ExactTargetServiceClient() : base("ExactTargetService.svc") { }

        /// <summary>
        /// Initializes a new instance of the Exacttarget service, which in turn initializes the ExactTargetServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public ExactTargetServiceClient(string authenticationToken) : base("ExactTargetService.svc", authenticationToken) { }

        /// <summary>
        /// Authenticate ExactTarget login info.
        /// </summary>
        /// <param name="exactTargetData">ExactTargetData.</param>
        /// <returns>bool.</returns>
        public bool Authenticate(ExactTargetData exactTargetData)
        {
            // The login data is sent to the service to be checked, and the channel is closed
            // whether the check passes, fails or throws.
            try
            {
                // Failed credentials give false, while a transport or service error comes back as
                // an exception.
                return ServiceInstance.Authenticate(exactTargetData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the base request information so the platform token goes with the
            // credential check.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}

using Jallavik.Cloud.Common;


namespace Jallavik.Cloud.Azure.ServiceManagement
{
    /// <summary>
    /// Advanced Service Manager
    /// </summary>
    public class AffinityGroupManager : CommandParameter
    {
        /// <summary>
        /// constructor that accepts the user defined value as the Parmater for the Class.
        /// </summary>
        /// <param name="param">The constructor parameter that has been used by the differnt domain class
        /// to create an instance of this class and call methods of this class.
        /// </param>
        public AffinityGroupManager(CloudServiceRequest param)
            : base(param)
        {
        }

        /// <summary>
        /// List the affinity groups accessible with the current account
        /// </summary>
        /// <returns>List of the affinity groups are returned as the response which is expected for this method</returns>
        public AffinityGroupList ListAffinityGroups()
        {
            // The command takes no arguments here; SubscriptionId is read inside the command from
            // CloudServiceOperation members.
            ListAffinityGroupsCommmand command = new ListAffinityGroupsCommmand();
            command.Run();
            // The as cast gives null when the response is not an AffinityGroupList. No
            // ProgressChanged handler is attached, unlike in CertificateManager.
            return command.OperationResponse as AffinityGroupList;
        }

        /// <summary>
        /// Gets the affinity group with the specified name in the specified subscription.
        /// </summary>
        /// <returns>The Affinity Group object is returned as the response which is expected for this method.</returns>
        public AffinityGroup GetAffinityGroup()
        {
            // AffinityGroupName is not checked before the call, because this command's Validate
            // always returns true.
            GetAffinityGroupCommmand command = new GetAffinityGroupCommmand();
            command.Run();
            return command.OperationResponse as AffinityGroup;
        }

    }

    /// <summary>
    /// This class represents the command def to list all the affinity groups associated with the current user account.
    /// </summary>
    internal class ListAffinityGroupsCommmand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            // No precondition; listing passes only the subscription id.
            return true;
        }
        /// <summary>
        /// Lists all the affinity groups.
        /// </summary>
        /// <param name="channel">The IServiceManagement channel reference to perform the affinity group list operation</param>
        protected override void PerformOperation(IServiceManagement channel)
        {
            AffinityGroupList list = channel.ListAffinityGroups(SubscriptionId);
            this.OperationResponse = list;
        }

    }

    /// <summary>
    /// The command def to get the details for the specific affinity group which is been supplied by the user.
    /// </summary>
    internal class GetAffinityGroupCommmand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            // No parameter check is done here; AffinityGroupName goes to the service as it is.
            return true;
        }
        /// <summary>
        /// Get the affinity group for the user given hosted service
        /// </summary>
        /// <param name="channel">The IServiceManagement channel reference to perform the affinity group get operation</param>
        protected override void PerformOperation(IServiceManagement channel)
        {
            AffinityGroup affinityGroup = channel.GetAffinityGroup(SubscriptionId, AffinityGroupName);
            this.OperationResponse = affinityGroup;
        }

    }
}

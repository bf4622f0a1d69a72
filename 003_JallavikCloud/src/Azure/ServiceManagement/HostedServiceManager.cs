/*
 * Wraps two hosted-service commands behind HostedServiceManager: reading a service with its
 * deployments, and creating one. Each public method creates its command, attaches the manager's
 * progress handler, runs it and detaches the handler in finally. The read command leaves the
 * channel's answer in OperationResponse, which GetProperties casts back to HostedService, so any
 * answer of another type also comes back as null.
 */
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    /// <summary>
    /// The cloud service (hosted service) of a request: its properties with its deployments, and
    /// its creation.
    /// </summary>
    public class HostedServiceManager : CommandParameter
    {
        public HostedServiceManager(CloudServiceRequest param)
            : base(param)
        {
        }

        /// <summary>The hosted service with its deployments; null when the command did not run.</summary>
        public HostedService GetProperties()
        {
            // Declared before try so finally can reach it; the null check covers a constructor
            // that throws before the handler was attached.
            GetHostedServiceCommand command = null;
            try
            {
                command = new GetHostedServiceCommand();
                command.ProgressChanged += this.command_ProgressChanged;
                command.Run();
                return command.OperationResponse as HostedService;
            }
            finally
            {
                if (command != null)
                    command.ProgressChanged -= this.command_ProgressChanged;
            }
        }

        /// <summary>Creates the hosted service in the request's location or affinity group.</summary>
        public void CreateHostedService()
        {
            CreateHostedServiceCommand command = null;
            try
            {
                command = new CreateHostedServiceCommand();
                command.ProgressChanged += this.command_ProgressChanged;
                command.Run();
            }
            finally
            {
                if (command != null)
                    command.ProgressChanged -= this.command_ProgressChanged;
            }
        }
    }

    internal class GetHostedServiceCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateHostedServiceName(true);
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            // Stored rather than returned, because GetProperties reads the result from the command
            // after Run completes.
            OperationResponse = channel.GetHostedServiceWithDetails(SubscriptionId, HostedServiceName);
        }
    }

    internal class CreateHostedServiceCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateHostedServiceName(true) && ValidateLocationConstraintNameOrAffinityGroupName();
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            // Empty location and affinity group become null, and because those data members use
            // EmitDefaultValue = false, a null one is left out of the XML, so only the one that is
            // set is sent.
            var input = new CreateHostedServiceInput
            {
                ServiceName = HostedServiceName,
                // The service takes the label base64-encoded.
                Label = ServiceManagementHelper.EncodeToBase64String(string.IsNullOrEmpty(Label) ? HostedServiceName : Label),
                Description = Description,
                Location = string.IsNullOrEmpty(LocationConstraintName) ? null : LocationConstraintName,
                AffinityGroup = string.IsNullOrEmpty(AffinityGroupName) ? null : AffinityGroupName,
            };
            channel.CreateHostedService(SubscriptionId, input);
        }
    }
}

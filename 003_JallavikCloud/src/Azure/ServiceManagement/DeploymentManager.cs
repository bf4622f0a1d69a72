/*
 * Each public method of DeploymentManager builds one CloudServiceOperation subclass and hands it
 * to Run, which attaches the manager's progress handler for the length of the call. Every command
 * reads its values from inherited properties, offers a Validate chain of checks, and in
 * PerformOperation issues its calls on the IServiceManagement channel it is given. The deployment
 * is addressed by slot for create, status, configuration and delete; the swap instead reads the
 * service's current deployments and names both sides. ChangeDeploymentConfigCommand is the only
 * command that carries its own state, the instance count passed to its constructor.
 */
using System.Linq;
using System.Xml;
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    /// <summary>
    /// The deployment in the request's slot of its cloud service: create it from the uploaded
    /// package, change its status or its instance count, swap it with the other slot, delete it.
    /// </summary>
    public class DeploymentManager : CommandParameter
    {
        public DeploymentManager(CloudServiceRequest param)
            : base(param)
        {
        }

        public void CreateDeployment()
        {
            Run(new CreateDeploymentCommand());
        }

        /// <summary>Sets the deployment to the request's status (Running or Suspended).</summary>
        public void UpdateDeploymentStatus()
        {
            Run(new UpdateDeploymentStatusCommand());
        }

        /// <summary>Sends the request's service configuration with every role's instance count set to the given count.</summary>
        public void ChangeDeploymentConfig(int instanceCount)
        {
            Run(new ChangeDeploymentConfigCommand(instanceCount));
        }

        public void SwapDeployment()
        {
            Run(new SwapDeploymentCommand());
        }

        public void DeleteDeployment()
        {
            Run(new DeleteDeploymentCommand());
        }

        /// <summary>
        /// Subscribing inside try and unsubscribing in finally removes the handler whether the
        /// command succeeds or throws, so the discarded command keeps no reference to this manager.
        /// </summary>
        private void Run(CloudServiceOperation command)
        {
            try
            {
                command.ProgressChanged += this.command_ProgressChanged;
                command.Run();
            }
            finally
            {
                command.ProgressChanged -= this.command_ProgressChanged;
            }
        }
    }

    internal class CreateDeploymentCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            // The && chain stops at the first failing check, so later checks are not evaluated
            // once one returns false.
            return ValidateHostedServiceName(true)
                && ValidateDeploymentName()
                && ValidateDeploymentSlot()
                && ValidatePackageLocation()
                && ValidateConfigFileLocation();
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            // An empty Label falls back to DeploymentName and is sent as Base64 of its UTF-8
            // bytes, e.g. "web" becomes "d2Vi". StartDeployment is true only for the exact,
            // case-sensitive status "Running"; new Uri throws if PackageLocation is not an
            // absolute URI.
            var input = new CreateDeploymentInput
            {
                Name = DeploymentName,
                PackageUrl = new System.Uri(PackageLocation),
                Label = ServiceManagementHelper.EncodeToBase64String(string.IsNullOrEmpty(Label) ? DeploymentName : Label),
                Configuration = Utility.GetSettings(ConfigFileLocation),
                StartDeployment = DeploymentStatus == "Running",
                TreatWarningsAsError = TreatWarningsAsError,
            };
            channel.CreateOrUpdateDeployment(SubscriptionId, HostedServiceName, DeploymentSlot, input);
        }
    }

    internal class UpdateDeploymentStatusCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateHostedServiceName(true) && ValidateDeploymentSlot() && ValidateDeploymentStatus();
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            // The status string goes to the service unchanged; only the channel's answer decides
            // whether it is accepted.
            channel.UpdateDeploymentStatusBySlot(SubscriptionId, HostedServiceName, DeploymentSlot, new UpdateDeploymentStatusInput { Status = DeploymentStatus });
        }
    }

    internal class ChangeDeploymentConfigCommand : CloudServiceOperation
    {
        private readonly int _instanceCount;

        internal ChangeDeploymentConfigCommand(int instanceCount)
        {
            _instanceCount = instanceCount;
        }

        internal override bool Validate()
        {
            return ValidateHostedServiceName(true) && ValidateDeploymentSlot() && ValidateConfigFileLocation();
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            var configuration = new XmlDocument();
            // The configuration is read into memory only; the file at ConfigFileLocation is never
            // written back.
            configuration.Load(ConfigFileLocation);
            // Every Instances element in the document gets the same count, so all roles are scaled
            // alike: with a count of 3 each becomes count="3".
            foreach (XmlElement instances in configuration.GetElementsByTagName("Instances"))
            {
                instances.SetAttribute("count", _instanceCount.ToString());
            }

            // The edited XML is sent Base64-encoded as the whole new configuration for the slot.
            var input = new ChangeConfigurationInput { Configuration = ServiceManagementHelper.EncodeToBase64String(configuration.OuterXml) };
            channel.ChangeConfigurationBySlot(SubscriptionId, HostedServiceName, DeploymentSlot, input);
        }
    }

    internal class SwapDeploymentCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateHostedServiceName(true) && ValidateSourceDeploymentName();
        }

        /// <summary>The staging deployment goes to production and the production one, if any, to staging.</summary>
        protected override void PerformOperation(IServiceManagement channel)
        {
            // A missing service or deployment list is treated as an empty list, so both slots then
            // read as vacant.
            var service = channel.GetHostedServiceWithDetails(SubscriptionId, HostedServiceName);
            var deployments = service == null || service.Deployments == null ? new DeploymentList() : service.Deployments;
            var production = deployments.FirstOrDefault(d => d.DeploymentSlot == DeploymentSlotType.Production);
            var staging = deployments.FirstOrDefault(d => d.DeploymentSlot == DeploymentSlotType.Staging);
            // The production name is kept on the command as DeploymentNameInProduction so it can
            // be read after Run; it is null when production holds nothing.
            DeploymentNameInProduction = production == null ? null : production.Name;
            // The source is the deployment found in staging, or SourceDeploymentName when staging
            // is empty; e.g. production "v1" and staging "v2" give Production "v1" and
            // SourceDeployment "v2".
            var input = new SwapDeploymentInput
            {
                Production = DeploymentNameInProduction,
                SourceDeployment = staging == null ? SourceDeploymentName : staging.Name,
            };
            channel.SwapDeployment(SubscriptionId, HostedServiceName, input);
        }
    }

    internal class DeleteDeploymentCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateHostedServiceName(true) && ValidateDeploymentSlot();
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            channel.DeleteDeploymentBySlot(SubscriptionId, HostedServiceName, DeploymentSlot);
        }
    }
}

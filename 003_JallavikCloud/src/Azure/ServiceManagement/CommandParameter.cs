/*
 * Loads one cloud service request into the static settings of CloudServiceOperation, so that
 * commands run afterwards read these values. Because the targets are static, constructing another
 * subclass instance overwrites the settings for all commands. The certificate settings come from
 * installer and helper values rather than from the request.
 */
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    public abstract class CommandParameter : HandleProgressChangeEvent
    {
        /// <summary>
        /// CloudServiceName feeds both DeploymentName and HostedServiceName, and DeploymentLocation
        /// becomes LocationConstraintName.
        /// </summary>
        protected CommandParameter(CloudServiceRequest param)
        {
            CloudServiceOperation.AffinityGroupName = param.AffinityGroupName;
            CloudServiceOperation.ConfigFileLocation = param.ConfigFileLocation;
            CloudServiceOperation.DeploymentSlot = param.DeploymentSlot;
            CloudServiceOperation.DeploymentName = param.CloudServiceName;
            CloudServiceOperation.Label = param.DeploymentLabel;
            CloudServiceOperation.HostedServiceName = param.CloudServiceName;
            CloudServiceOperation.SubscriptionId = param.SubscriptionID;
            CloudServiceOperation.PackageLocation = param.PackageLocation;
            CloudServiceOperation.LocationConstraintName = param.DeploymentLocation;
            CloudServiceOperation.DeploymentStatus = param.DeploymentStatus;
            CloudServiceOperation.StorageServiceName = param.StorageAccountID;
            // Fixed to "Staging" regardless of the request.
            CloudServiceOperation.SourceDeploymentName = "Staging";
            CloudServiceOperation.CertificateFile = Installer.PathInfo.Cert_Pfx_File;
            CloudServiceOperation.CertificateThumbprint = CertificateHelper.Thumbprint;
            CloudServiceOperation.CertificatePassword = "CERTIFICATE_PASSWORD";
            // With a file path and a password set, ValidateCertificate loads the certificate from
            // that PFX file instead of searching the certificate store.
            CloudServiceOperation.CertificateFormat = "pfx";
            // "true" parses as a bool, so ValidateShowDeploymentString passes.
            CloudServiceOperation.ShowDeploymentString = "true";
        }
    }
}

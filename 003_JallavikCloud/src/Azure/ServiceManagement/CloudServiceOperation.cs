/*
 * Runs management operations over a REST channel secured with a client certificate. Settings live
 * in static properties shared by every instance, and paired validators check them. Run validates
 * the subscription id and certificate, then the subclass's Validate. It then opens the channel,
 * calls the subclass's PerformOperation inside an operation context and reads the response
 * headers. When the service answers 202 Accepted, it polls the operation status until the
 * operation finishes. Callers read the result from OperationResponse after Run returns.
 */
using System;
using System.IO;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Threading;
using Jallavik.FileSync.Common;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    /// <summary>
    /// Base for concrete commands, which override Validate and PerformOperation. All inputs come
    /// from static properties, so every instance sees the last values assigned.
    /// </summary>
    internal class CloudServiceOperation : HandleProgressChangeEvent
    {
        /// <summary>
        /// 30 * 60 = 1800. WaitForAsyncOperation compares its poll counter against this value and
        /// stops polling once the counter exceeds it.
        /// </summary>
        internal const int PollTimeoutInSeconds = 30 * 60;
        /// <summary>
        /// Milliseconds passed to Thread.Sleep after each status poll, so polls are about three
        /// seconds apart.
        /// </summary>
        internal const int WaitForAsyncOperationInterval = 3000;

        /// <summary>
        /// Assigned in Run. WaitForAsyncOperation also reads it to open its context scope, so Run
        /// must set it before polling starts.
        /// </summary>
        private IServiceManagement serviceManagement;

        internal CloudServiceOperation() {}

        /// <summary>
        /// Static, like every setting here, so it is shared by all commands in the process and
        /// normally filled in by the CommandParameter constructor.
        /// </summary>
        internal static string SubscriptionId { get; set; }
        /// <summary>
        /// Like most validators below, this returns false for null or empty and shows no message.
        /// </summary>
        internal static bool ValidateSubscriptionId()
        {
            if (string.IsNullOrEmpty(SubscriptionId))
            {
                return false;
            }
            return true;
        }

        internal static string Label { get; set; }
        internal static bool ValidateLabel(bool displayError)
        {
            if (string.IsNullOrEmpty(Label))
            {
                return false;
            }
            return true;
        }

        internal static string Description { get; set; }
        internal static bool ValidateDescription(bool displayError)
        {
            if (string.IsNullOrEmpty(Description))
            {
                return false;
            }
            return true;
        }

        internal static string KeyType { get; set; }
        internal static bool ValidateKeyType()
        {
            if (string.IsNullOrEmpty(KeyType))
            {
                return false;
            }
            return true;
        }

        internal static string CertificateAlgorithm { get; set; }
        protected bool ValidateCertificateAlgorithm()
        {
            if (string.IsNullOrEmpty(CertificateAlgorithm))
            {
                return false;
            }
            return true;
        }

        internal static string CertificatePassword { get; set; }
        protected bool ValidateCertificatePassword()
        {
            if (string.IsNullOrEmpty(CertificatePassword))
            {
                return false;
            }
            return true;
        }

        internal static string CertificateFile { get; set; }
        /// <summary>
        /// Returns false when the path is empty, when the file is missing, or when File.Exists
        /// throws. Any exception is swallowed here.
        /// </summary>
        protected bool ValidateCertificateFilePath()
        {
            if (string.IsNullOrEmpty(CertificateFile))
            {
                return false;
            }
            try
            {
                if (!File.Exists(CertificateFile))
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        internal static string CertificateFormat { get; set; }
        protected bool ValidateCertificateFormat()
        {
            if (string.IsNullOrEmpty(CertificateFormat))
            {
                return false;
            }
            return true;
        }

        internal static string DeploymentName { get; set; }
        internal static bool ValidateDeploymentName()
        {
            if (string.IsNullOrEmpty(DeploymentName))
            {
                return false;
            }
            return true;
        }

        internal static string DeploymentSlot { get; set; }
        internal static bool ValidateDeploymentSlot()
        {
            if (string.IsNullOrEmpty(DeploymentSlot))
            {
                return false;
            }
            return true;
        }

        /// <returns> True if at least either one is specified. False otherwise.</returns>
        internal static bool ValidateDeploymentNameOrSlot()
        {
            if (string.IsNullOrEmpty(DeploymentSlot) && string.IsNullOrEmpty(DeploymentName))
            {
                return false;
            }
            return true;
        }

        internal static string RoleInstanceName { get; set; }
        internal static bool ValidateRoleInstanceName()
        {
            if (string.IsNullOrEmpty(RoleInstanceName))
            {
                return false;
            }
            return true;
        }

        internal static string DeploymentStatus { get; set; }
        internal static bool ValidateDeploymentStatus()
        {
            if (string.IsNullOrEmpty(DeploymentStatus))
            {
                return false;
            }
            return true;
        }

        internal static string PackageLocation { get; set; }
        internal static bool ValidatePackageLocation()
        {
            if (string.IsNullOrEmpty(PackageLocation))
            {
                return false;
            }

            if (!Uri.IsWellFormedUriString(PackageLocation, UriKind.Absolute))
            {
                return false;
            }

            return true;
        }

        internal static string ConfigFileLocation { get; set; }
        /// <summary>
        /// The file must exist locally. Unlike ValidateCertificateFilePath, an exception from
        /// File.Exists is not caught here.
        /// </summary>
        internal static bool ValidateConfigFileLocation()
        {
            if (string.IsNullOrEmpty(ConfigFileLocation))
            {
                return false;
            }
            if (!File.Exists(ConfigFileLocation))
            {
                return false;
            }

            return true;
        }

        internal static string RoleToUpgrade { get; set; }
        internal static bool ValidateRoleToUpgrade()
        {
            if (string.IsNullOrEmpty(RoleToUpgrade))
            {
                return false;
            }
            return true;
        }

        internal static string Mode { get; set; }
        internal static bool ValidateMode()
        {
            if (string.IsNullOrEmpty(Mode))
            {
                return false;
            }
            return true;
        }

        internal static string UpgradeDomainString { get; set; }
        /// <summary>
        /// Returns true for any non-empty value, so both "2" and "abc" pass. The parse result is
        /// never read.
        /// </summary>
        internal static bool ValidateUpgradeDomainString()
        {
            if (string.IsNullOrEmpty(UpgradeDomainString))
            {
                return false;
            }

            int.TryParse(UpgradeDomainString, out _);

            return true;
        }

        internal static string SourceDeploymentName { get; set; }
        internal static bool ValidateSourceDeploymentName()
        {
            if (string.IsNullOrEmpty(SourceDeploymentName))
            {
                return false;
            }
            return true;
        }

        internal static string OperationId { get; set; }
        internal static bool ValidateOperationId()
        {
            if (string.IsNullOrEmpty(OperationId))
            {
                return false;
            }
            return true;
        }

        internal static string HostedServiceName { get; set; }
        /// <summary>
        /// An empty name yields false only when displayError is true. With displayError false, an
        /// empty name returns true.
        /// </summary>
        internal static bool ValidateHostedServiceName(bool displayError = true)
        {
            if (string.IsNullOrEmpty(HostedServiceName))
            {
                if (displayError)
                {
                    return false;
                    
                }
            }
            return true;
        }

        /// <summary>
        /// Returns true when either the label or the description is set, or both are set.
        /// </summary>
        internal static bool ValidateHostedServiceLabelAndOrDescription()
        {
            // Label or description need to be specified, or both
            if (!ValidateDescription(false) && !ValidateLabel(false))
            {
                return false;
            }
            return true;
        }

        internal static string LocationConstraintName { get; set; }
        /// <summary>
        /// Exactly one of the two must be set. Both set returns false, and neither set also returns
        /// false.
        /// </summary>
        internal static bool ValidateLocationConstraintNameOrAffinityGroupName()
        {
            if (!string.IsNullOrEmpty(LocationConstraintName) && !string.IsNullOrEmpty(AffinityGroupName))
            {
                return false;
            }
            if (string.IsNullOrEmpty(LocationConstraintName) && string.IsNullOrEmpty(AffinityGroupName))
            {
                return false;
            }
            return true;
        }

        internal static string ShowDeploymentString { get; set; }
        /// <summary>
        /// An empty value counts as valid. Otherwise the value must parse as a bool: "true" and
        /// "False" pass, while "yes" fails.
        /// </summary>
        internal static bool ValidateShowDeploymentString()
        {
            if (!string.IsNullOrEmpty(ShowDeploymentString))
            {
                var show = false;
                if (!bool.TryParse(ShowDeploymentString, out show))
                {
                    return false;
                }
            }
            return true;
        }

        internal static string StorageServiceName { get; set; }
        /// <summary>
        /// Follows the same rule as ValidateHostedServiceName: an empty name is rejected only when
        /// displayError is true.
        /// </summary>
        internal static bool ValidateStorageServiceName(bool displayError = true)
        {
            if (string.IsNullOrEmpty(StorageServiceName))
            {
                if (displayError)
                {
                    return false;
                }
            }
            return true;
        }

        internal static string AffinityGroupName { get; set; }
        /// <summary>
        /// When displayError is true, an empty name throws instead of returning false. The method
        /// returns false only when displayError is false.
        /// </summary>
        internal static bool ValidateAffinityGroupName(bool displayError = true)
        {
            if (string.IsNullOrEmpty(AffinityGroupName))
            {
                if (displayError)
                {
                    throw new Exception("Affinity group is null or empty");
                }
                return false;
            }
            return true;
        }

        internal static string CertificateThumbprint { get; set; }
        protected bool ValidateCertificateThumbprint()
        {
            if (string.IsNullOrEmpty(CertificateThumbprint))
            {
                return false;
            }
            return true;
        }

        internal static X509Certificate2 Certificate { get; set; }
        /// <summary>
        /// Requires a thumbprint even when loading from file. With a file and a password, it loads
        /// that PFX and does not compare its thumbprint. Otherwise it searches the current user's
        /// personal store, with validOnly false, and needs exactly one match: zero or several
        /// matches return false. On success it sets Certificate as a side effect.
        /// </summary>
        internal static bool ValidateCertificate()
        {
            if (string.IsNullOrEmpty(CertificateThumbprint))
            {
                return false;
            }
            if (!string.IsNullOrEmpty(CertificateFile) && !string.IsNullOrEmpty(CertificatePassword))
            {
                Certificate = new X509Certificate2(CertificateFile, CertificatePassword);
            }
            else
            {
                var certificateStore = new X509Store(StoreName.My, StoreLocation.CurrentUser);
                certificateStore.Open(OpenFlags.ReadOnly);
                var certificates = certificateStore.Certificates.Find(X509FindType.FindByThumbprint, CertificateThumbprint, false);

                if (certificates.Count != 1)
                {
                    return false;
                }

                Certificate = certificates[0];
            }
            return true;
        }

        internal static string DeploymentNameInProduction { get; set; }
        internal static bool TreatWarningsAsError { get; set; }

        internal virtual void Usage() {}
        /// <summary>
        /// The base returns false, so Run stops before contacting the service unless a subclass
        /// overrides this.
        /// </summary>
        internal virtual bool Validate()
        {
            return false;
        }

        /// <summary>
        /// Subclasses make the REST call here and store any result in OperationResponse.
        /// </summary>
        protected virtual void PerformOperation(IServiceManagement channel) {}

        /// <summary>
        /// Stays null when Run returns early or the operation sets nothing.
        /// </summary>
        internal object OperationResponse { get; set; }

        /// <summary>
        /// A validation failure returns silently, with no exception and no message beyond the first
        /// progress message. Service and communication failures propagate to the caller.
        /// </summary>
        internal void Run()
        {
            RaiseFormatedMessage("Executing command...");

            // The order matters. ValidateCertificate sets Certificate, which the channel creation
            // below needs, and short-circuiting skips the later checks once one fails.
            if (!ValidateSubscriptionId() || !ValidateCertificate() || !Validate())
            {
                return;
            }

            // Create HTTPs channel to make REST calls
            serviceManagement = ServiceManagementHelper.CreateServiceManagementChannel("WindowsAzureEndPoint", Certificate);

            try
            {
                string operationId = null;
                HttpStatusCode? statusCode = null;
                string statusDescription = null;

                // The scope binds WebOperationContext.Current to this channel, so the response
                // headers of the call made inside it can be read.
                using (new OperationContextScope((IContextChannel)serviceManagement))
                {
                    try
                    {
                        PerformOperation(serviceManagement);
                        if (WebOperationContext.Current.IncomingResponse != null)
                        {
                            // This request id becomes the tracking id that WaitForAsyncOperation
                            // polls with.
                            operationId = WebOperationContext.Current.IncomingResponse.Headers["x-ms-request-id"];
                            statusCode = WebOperationContext.Current.IncomingResponse.StatusCode;
                            statusDescription = WebOperationContext.Current.IncomingResponse.StatusDescription;
                            RaiseFormatedMessage("Operation performed with trackingId:{0}, statusCode:{1}, statusDescription:{2}...", operationId, statusCode, statusDescription);
                        }
                    }
                    catch (CommunicationException ce)
                    {
                        ConsoleWriter.WriteLine(ce);
                        RaiseFormatedMessage("Communication Exception Raised: {0}", ce.Message);

                        // If no service error can be extracted, the original exception is rethrown
                        // with its stack. If one is extracted, a new Exception carries only the
                        // service message.
                        ServiceManagementError error = null;
                        HttpStatusCode httpStatusCode;
                        string responseBody;
                        ServiceManagementHelper.TryGetExceptionDetails(ce, out error, out httpStatusCode, out responseBody);
                        if (error == null)
                        {
                            throw;
                        }
                        throw new Exception(error.Message);
                    }
                }

                // Wait for operation to complete if async request was accepted
                if (operationId != null && statusCode != null && statusCode == HttpStatusCode.Accepted)
                {
                    RaiseFormatedMessage("Waiting for async operation to be completed...");
                    // Only 202 Accepted with a request id leads to polling. A 200 response, for
                    // instance, returns right after the call.
                    WaitForAsyncOperation(serviceManagement, operationId);
                }
            }
            catch (TimeoutException)
            {
                // Timeouts are rethrown without console logging. Every other exception is written
                // out first and then rethrown.
                throw;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
        }

        /// <summary>
        /// Polls GetOperationStatus, sleeping about three seconds after each poll. It stops on
        /// status "Failed" or "Succeeded", or once the counter passes 1800. No exception is raised
        /// on "Failed", and the result is not returned.
        /// </summary>
        private void WaitForAsyncOperation(IServiceManagement service, string trackingId)
        {
            int count = 0;
            Operation operationStatus;
            do
            {
                using (new OperationContextScope((IContextChannel)serviceManagement))
                {
                    operationStatus = service.GetOperationStatus(SubscriptionId, trackingId);
                    // Pause between polls
                    Thread.Sleep(WaitForAsyncOperationInterval);
                    ++count;
                    if (count > PollTimeoutInSeconds)
                    {
                        break;
                    }
                }

            } while (operationStatus.Status != "Failed" && operationStatus.Status != "Succeeded");

            // Raised whether the operation failed, succeeded or the counter limit ended polling.
            RaiseFormatedMessage("Aync Operation completed for the trackingId:{0}", trackingId);
        }
    }
}

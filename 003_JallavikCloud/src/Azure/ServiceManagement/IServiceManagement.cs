// The Windows Azure service management REST API as this part calls it: the channel contract, the
// data contracts of its requests and answers, and the helper that opens a channel with the
// subscription's management certificate. Written from the commands that call it; the channel's
// address and binding are the client endpoint configuration the commands name.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.Serialization;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using System.ServiceModel.Web;
using System.Text;
using System.Xml;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    /// <summary>
    /// Staging is 0 and Production is 1 by implicit numbering.
    /// </summary>
    public enum DeploymentSlot
    {
        Staging = 0,
        Production,
    }

    /// <summary>
    /// Each UriTemplate is relative to the endpoint's base address; names in braces are filled from
    /// the method arguments of the same name, and a parameter not named in the template is sent as
    /// the request body, serialized as XML under its data contract name.
    /// </summary>
    [ServiceContract(Namespace = ServiceManagementHelper.Namespace)]
    public interface IServiceManagement
    {
        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/operations/{operationTrackingId}")]
        Operation GetOperationStatus(string subscriptionId, string operationTrackingId);

        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}")]
        Subscription GetSubscription(string subscriptionId);

        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/affinitygroups")]
        AffinityGroupList ListAffinityGroups(string subscriptionId);

        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/affinitygroups/{affinityGroupName}")]
        AffinityGroup GetAffinityGroup(string subscriptionId, string affinityGroupName);

        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/certificates")]
        CertificateList ListCertificates(string subscriptionId, string serviceName);

        /// <summary>
        /// One path segment joins two arguments with a hyphen: algorithm "sha1" and thumbprint
        /// "12AB" give ".../certificates/sha1-12AB".
        /// </summary>
        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/certificates/{thumbprintAlgorithm}-{thumbprint}")]
        Certificate GetCertificate(string subscriptionId, string serviceName, string thumbprintAlgorithm, string thumbprint);

        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/certificates")]
        void AddCertificates(string subscriptionId, string serviceName, CertificateFile input);

        /// <summary>
        /// Same address as GetCertificate; only the HTTP method differs.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "DELETE", UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/certificates/{thumbprintAlgorithm}-{thumbprint}")]
        void DeleteCertificate(string subscriptionId, string serviceName, string thumbprintAlgorithm, string thumbprint);

        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/services/storageservices")]
        StorageServiceList ListStorageServices(string subscriptionId);

        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/services/storageservices/{serviceName}/keys")]
        StorageService GetStorageKeys(string subscriptionId, string serviceName);

        /// <summary>
        /// The query part is fixed in the template, so the call always asks for regeneration with
        /// the body choosing which key.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "{subscriptionId}/services/storageservices/{serviceName}/keys?action=regenerate")]
        StorageService RegenerateStorageServiceKeys(string subscriptionId, string serviceName, RegenerateKeys regenerateKeys);

        /// <summary>
        /// The fixed embed-detail query asks for the service's deployments as well, which is what
        /// fills HostedService.Deployments for the swap and properties commands.
        /// </summary>
        [OperationContract]
        [WebGet(UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}?embed-detail=true")]
        HostedService GetHostedServiceWithDetails(string subscriptionId, string serviceName);

        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "{subscriptionId}/services/hostedservices")]
        void CreateHostedService(string subscriptionId, CreateHostedServiceInput input);

        /// <summary>
        /// Swap posts to the service's own address; the body's root element, named Swap by
        /// SwapDeploymentInput's contract, tells this request apart from other posts there.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}")]
        void SwapDeployment(string subscriptionId, string serviceName, SwapDeploymentInput input);

        /// <summary>
        /// The slot is a plain string inserted into the path, so the caller's value is used as
        /// written.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/deploymentslots/{deploymentSlot}")]
        void CreateOrUpdateDeployment(string subscriptionId, string serviceName, string deploymentSlot, CreateDeploymentInput input);

        [OperationContract]
        [WebInvoke(Method = "DELETE", UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/deploymentslots/{deploymentSlot}")]
        void DeleteDeploymentBySlot(string subscriptionId, string serviceName, string deploymentSlot);

        /// <summary>
        /// The status and configuration changes share the slot address and differ only in the comp
        /// query value.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/deploymentslots/{deploymentSlot}/?comp=status")]
        void UpdateDeploymentStatusBySlot(string subscriptionId, string serviceName, string deploymentSlot, UpdateDeploymentStatusInput input);

        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "{subscriptionId}/services/hostedservices/{serviceName}/deploymentslots/{deploymentSlot}/?comp=config")]
        void ChangeConfigurationBySlot(string subscriptionId, string serviceName, string deploymentSlot, ChangeConfigurationInput input);
    }

    /// <summary>
    /// Read out of failed calls by TryGetExceptionDetails, which expects it under an Error root
    /// element in the contract namespace.
    /// </summary>
    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class ServiceManagementError : IExtensibleDataObject
    {
        /// <summary>
        /// Members are read in Order sequence; an element arriving out of that order is not bound
        /// to its member, which stays default, and the element is held in ExtensionData.
        /// </summary>
        [DataMember(Order = 1)]
        public string Code { get; set; }

        [DataMember(Order = 2)]
        public string Message { get; set; }

        /// <summary>
        /// IExtensibleDataObject keeps elements the contract does not declare here instead of
        /// discarding them; the other contracts below follow the same pattern.
        /// </summary>
        public ExtensionDataObject ExtensionData { get; set; }
    }

    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class Operation : IExtensibleDataObject
    {
        /// <summary>
        /// The wire element is ID; the property name differs.
        /// </summary>
        [DataMember(Name = "ID", Order = 1)]
        public string OperationTrackingId { get; set; }

        [DataMember(Order = 2)]
        public string Status { get; set; }

        /// <summary>
        /// With EmitDefaultValue = false a status of 0 is not written, and when the element is
        /// absent on reading the property stays 0.
        /// </summary>
        [DataMember(Order = 3, EmitDefaultValue = false)]
        public int HttpStatusCode { get; set; }

        [DataMember(Order = 4, EmitDefaultValue = false)]
        public ServiceManagementError Error { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class Subscription : IExtensibleDataObject
    {
        [DataMember(Order = 1, EmitDefaultValue = false)]
        public string SubscriptionID { get; set; }

        [DataMember(Order = 2, EmitDefaultValue = false)]
        public string SubscriptionName { get; set; }

        [DataMember(Order = 3, EmitDefaultValue = false)]
        public string SubscriptionStatus { get; set; }

        [DataMember(Order = 4, EmitDefaultValue = false)]
        public string AccountAdminLiveEmailId { get; set; }

        [DataMember(Order = 5, EmitDefaultValue = false)]
        public string ServiceAdminLiveEmailId { get; set; }

        /// <summary>
        /// The counts have no EmitDefaultValue setting, so they are always written and read as 0
        /// when absent.
        /// </summary>
        [DataMember(Order = 6)]
        public int MaxCoreCount { get; set; }

        [DataMember(Order = 7)]
        public int MaxStorageAccounts { get; set; }

        [DataMember(Order = 8)]
        public int MaxHostedServices { get; set; }

        [DataMember(Order = 9)]
        public int CurrentCoreCount { get; set; }

        [DataMember(Order = 10)]
        public int CurrentHostedServices { get; set; }

        [DataMember(Order = 11)]
        public int CurrentStorageAccounts { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class AffinityGroup : IExtensibleDataObject
    {
        [DataMember(Order = 1, EmitDefaultValue = false)]
        public string Name { get; set; }

        [DataMember(Order = 2)]
        public string Label { get; set; }

        [DataMember(Order = 3)]
        public string Description { get; set; }

        [DataMember(Order = 4)]
        public string Location { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    /// <summary>
    /// Maps a list to an AffinityGroups element holding one AffinityGroup element per item; the
    /// other list classes map their element names the same way.
    /// </summary>
    [CollectionDataContract(Name = "AffinityGroups", ItemName = "AffinityGroup", Namespace = ServiceManagementHelper.Namespace)]
    public class AffinityGroupList : List<AffinityGroup>
    {
    }

    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class Certificate : IExtensibleDataObject
    {
        [DataMember(Order = 1, EmitDefaultValue = false)]
        public Uri CertificateUrl { get; set; }

        [DataMember(Order = 2, EmitDefaultValue = false)]
        public string Thumbprint { get; set; }

        [DataMember(Order = 3, EmitDefaultValue = false)]
        public string ThumbprintAlgorithm { get; set; }

        [DataMember(Order = 4, EmitDefaultValue = false)]
        public string Data { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [CollectionDataContract(Name = "Certificates", ItemName = "Certificate", Namespace = ServiceManagementHelper.Namespace)]
    public class CertificateList : List<Certificate>
    {
    }

    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class CertificateFile : IExtensibleDataObject
    {
        /// <summary>
        /// None of these members omit defaults, so a null one is written as an empty nil element
        /// rather than left out.
        /// </summary>
        [DataMember(Order = 1)]
        public string Data { get; set; }

        [DataMember(Order = 2)]
        public string CertificateFormat { get; set; }

        [DataMember(Order = 3)]
        public string Password { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [CollectionDataContract(Name = "StorageServices", ItemName = "StorageService", Namespace = ServiceManagementHelper.Namespace)]
    public class StorageServiceList : List<StorageService>
    {
    }

    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class Deployment : IExtensibleDataObject
    {
        [DataMember(Order = 1, EmitDefaultValue = false)]
        public string Name { get; set; }

        /// <summary>
        /// Kept as a string; SwapDeploymentCommand matches it against slot names to find the
        /// production and staging deployments.
        /// </summary>
        [DataMember(Order = 2)]
        public string DeploymentSlot { get; set; }

        [DataMember(Order = 3, EmitDefaultValue = false)]
        public string PrivateID { get; set; }

        [DataMember(Order = 4)]
        public string Status { get; set; }

        [DataMember(Order = 5, EmitDefaultValue = false)]
        public string Label { get; set; }

        [DataMember(Order = 6, EmitDefaultValue = false)]
        public Uri Url { get; set; }

        [DataMember(Order = 7, EmitDefaultValue = false)]
        public string Configuration { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [CollectionDataContract(Name = "Deployments", ItemName = "Deployment", Namespace = ServiceManagementHelper.Namespace)]
    public class DeploymentList : List<Deployment>
    {
    }

    [DataContract(Namespace = ServiceManagementHelper.Namespace)]
    public class HostedService : IExtensibleDataObject
    {
        [DataMember(Order = 1, EmitDefaultValue = false)]
        public Uri Url { get; set; }

        [DataMember(Order = 2, EmitDefaultValue = false)]
        public string ServiceName { get; set; }

        /// <summary>
        /// Filled only when the service returns deployment detail; otherwise null, which the swap
        /// command treats as an empty list.
        /// </summary>
        [DataMember(Order = 3, EmitDefaultValue = false)]
        public DeploymentList Deployments { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    /// <summary>
    /// The contract name gives the body's root element, CreateHostedService; callers must
    /// Base64-encode Label themselves.
    /// </summary>
    [DataContract(Name = "CreateHostedService", Namespace = ServiceManagementHelper.Namespace)]
    public class CreateHostedServiceInput : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public string ServiceName { get; set; }

        [DataMember(Order = 2)]
        public string Label { get; set; }

        [DataMember(Order = 3, EmitDefaultValue = false)]
        public string Description { get; set; }

        [DataMember(Order = 4, EmitDefaultValue = false)]
        public string Location { get; set; }

        [DataMember(Order = 5, EmitDefaultValue = false)]
        public string AffinityGroup { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [DataContract(Name = "CreateDeployment", Namespace = ServiceManagementHelper.Namespace)]
    public class CreateDeploymentInput : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public string Name { get; set; }

        [DataMember(Order = 2)]
        public Uri PackageUrl { get; set; }

        [DataMember(Order = 3)]
        public string Label { get; set; }

        [DataMember(Order = 4)]
        public string Configuration { get; set; }

        /// <summary>
        /// Both flags are always written as true or false.
        /// </summary>
        [DataMember(Order = 5)]
        public bool StartDeployment { get; set; }

        [DataMember(Order = 6)]
        public bool TreatWarningsAsError { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [DataContract(Name = "UpdateDeploymentStatus", Namespace = ServiceManagementHelper.Namespace)]
    public class UpdateDeploymentStatusInput : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public string Status { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [DataContract(Name = "ChangeConfiguration", Namespace = ServiceManagementHelper.Namespace)]
    public class ChangeConfigurationInput : IExtensibleDataObject
    {
        [DataMember(Order = 1)]
        public string Configuration { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    [DataContract(Name = "Swap", Namespace = ServiceManagementHelper.Namespace)]
    public class SwapDeploymentInput : IExtensibleDataObject
    {
        /// <summary>
        /// Written even when null, so a swap with an empty production slot sends a nil Production
        /// element.
        /// </summary>
        [DataMember(Order = 1)]
        public string Production { get; set; }

        [DataMember(Order = 2)]
        public string SourceDeployment { get; set; }

        public ExtensionDataObject ExtensionData { get; set; }
    }

    public static class ServiceManagementHelper
    {
        /// <summary>
        /// Shared by every contract above, the service contract and the error reader.
        /// </summary>
        public const string Namespace = "http://schemas.microsoft.com/windowsazure";
        /// <summary>
        /// The header name and value that VersionHeaderBehavior puts on every outgoing request.
        /// </summary>
        private const string VersionHeader = "x-ms-version";
        private const string Version = "2011-10-01";

        /// <summary>
        /// Opens a channel through the named client endpoint of the configuration (its address is
        /// the management service's), signed in with the management certificate.
        /// </summary>
        public static IServiceManagement CreateServiceManagementChannel(string endpointConfigurationName, X509Certificate2 cert)
        {
            // The factory takes address and binding from the named client endpoint in the
            // application's configuration; the behavior and certificate are set before
            // CreateChannel, since changes after the channel is opened would not apply.
            var factory = new WebChannelFactory<IServiceManagement>(endpointConfigurationName);
            factory.Endpoint.Behaviors.Add(new VersionHeaderBehavior());
            // The management certificate is offered as the TLS client certificate, which is how
            // the service identifies the caller.
            factory.Credentials.ClientCertificate.Certificate = cert;
            return factory.CreateChannel();
        }

        /// <summary>Reads the service's error, its status and the answer's body out of a failed call.</summary>
        public static bool TryGetExceptionDetails(CommunicationException exception, out ServiceManagementError errorDetails, out HttpStatusCode httpStatusCode, out string responseBody)
        {
            // Out values are set first so every return path leaves them defined: null, 0 and null.
            errorDetails = null;
            httpStatusCode = 0;
            responseBody = null;
            var webException = exception.InnerException as WebException;
            var response = webException == null ? null : webException.Response as HttpWebResponse;
            // Without an HTTP response, such as on a failed connection, there is nothing to read
            // and the method returns false.
            if (response == null)
            {
                return false;
            }

            httpStatusCode = response.StatusCode;
            // The body stream can be read once, so its text is kept in responseBody for the caller
            // as well as for parsing.
            using (var reader = new StreamReader(response.GetResponseStream()))
            {
                responseBody = reader.ReadToEnd();
            }

            // A body that is not the expected Error XML returns false, but httpStatusCode and
            // responseBody are still filled for the caller.
            try
            {
                using (var xml = XmlReader.Create(new StringReader(responseBody)))
                {
                    errorDetails = (ServiceManagementError)new DataContractSerializer(typeof(ServiceManagementError), "Error", Namespace).ReadObject(xml);
                }
            }
            catch (SerializationException)
            {
                return false;
            }
            catch (XmlException)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// UTF-8 first, then Base64: "web" gives "d2Vi"; a null string throws.
        /// </summary>
        public static string EncodeToBase64String(string original)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(original));
        }

        /// <summary>Sends the API version the service asks of every request.</summary>
        private sealed class VersionHeaderBehavior : IEndpointBehavior, IClientMessageInspector
        {
            public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters) { }

            public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime)
            {
                clientRuntime.MessageInspectors.Add(this);
            }

            public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher) { }

            public void Validate(ServiceEndpoint endpoint) { }

            public object BeforeSendRequest(ref Message request, IClientChannel channel)
            {
                object property;
                HttpRequestMessageProperty http;
                // An existing HTTP property is reused so values already on it, such as the HTTP
                // method, are kept; a new one is added only when none exists.
                if (request.Properties.TryGetValue(HttpRequestMessageProperty.Name, out property))
                {
                    http = (HttpRequestMessageProperty)property;
                }
                else
                {
                    http = new HttpRequestMessageProperty();
                    request.Properties.Add(HttpRequestMessageProperty.Name, http);
                }

                http.Headers[VersionHeader] = Version;
                // Returns no correlation state, as AfterReceiveReply does nothing with replies.
                return null;
            }

            public void AfterReceiveReply(ref Message reply, object correlationState) { }
        }
    }
}

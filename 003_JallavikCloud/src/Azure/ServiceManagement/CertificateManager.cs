using System;
using System.IO;
using Jallavik.Cloud.Common;


namespace Jallavik.Cloud.Azure.ServiceManagement
{
    /// <summary>
    /// Advanced Service Manager
    /// </summary>
    public class CertificateManager : CommandParameter
    {
        /// <summary>
        /// constructor that accepts the user defined value as the Parmater for the Class.
        /// </summary>
        /// <param name="param">The constructor parameter that has been used by the differnt domain class
        /// to create an instance of this class and call methods of this class.
        /// </param>
        public CertificateManager(CloudServiceRequest param)
            : base(param)
        {
        }

        /// <summary>
        /// Lists the certificates associated with the specified hosted service.
        /// </summary>
        /// <returns>List of certificates object</returns>
        public CertificateList ListCertificates()
        {
            // The handler is attached only for this run. The finally block detaches it even when
            // Run throws, and the null check covers a constructor that throws first.
            ListCertificatesCommand command = null;
            try
            {
                command = new ListCertificatesCommand();
                command.ProgressChanged += this.command_ProgressChanged;
                command.Run();
                // Null if the response is not a CertificateList.
                return command.OperationResponse as CertificateList;
            }
            finally
            {
                if (command != null)
                    command.ProgressChanged -= this.command_ProgressChanged;
            }
        }

        /// <summary>
        /// Gets the properties of the specified certificate including the public portion of the certificate.
        /// </summary>
        /// <returns>Certificate object</returns>
        public Certificate GetCertificate()
        {
            GetCertificateCommand command = null;
            try
            {
                command = new GetCertificateCommand();
                command.ProgressChanged += this.command_ProgressChanged;
                command.Run();
                return command.OperationResponse as Certificate;
            }
            finally
            {
                if (command != null)
                    command.ProgressChanged -= this.command_ProgressChanged;
            }
        }

        /// <summary>
        /// Add a X.509 certificate to specified hosted service.
        /// </summary>
        public void AddCertificate()
        {
            AddCertificatesCommand command = null;
            try
            {
                command = new AddCertificatesCommand();
                command.ProgressChanged += this.command_ProgressChanged;
                command.Run();
            }
            finally
            {
                if (command != null)
                    command.ProgressChanged -= this.command_ProgressChanged;
            }
        }

        /// <summary>
        /// Deletes the specified X.509 certificate from the specified hosted service.
        /// </summary>
        public void DeleteCertificate()
        {
            DeleteCertificateCommand command = null;
            try
            {
                command = new DeleteCertificateCommand();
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

    /// <summary>
    /// This class represents the command definition to list all the certificates associated with the hosted service.
    /// </summary>
    internal class ListCertificatesCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            // Listing requires only the hosted service name.
            return ValidateHostedServiceName(true);
        }
        /// <summary>
        /// Performs the Perform Operation with specified channel reference
        /// </summary>
        protected override void PerformOperation(IServiceManagement channel)
        {
            CertificateList list = channel.ListCertificates(SubscriptionId, HostedServiceName);
            this.OperationResponse = list;
        }

    }

    /// <summary>
    /// This class represents the command definition to get the specific certificate by accessing the subscription id, hosted service name, thumb print and the 
    /// certificate algorithm combination
    /// </summary>
    internal class GetCertificateCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            // Checks run in order and stop at the first failure: service name, then algorithm,
            // then thumbprint, which together identify one certificate.
            return ValidateHostedServiceName(true)
                && ValidateCertificateAlgorithm()
                && ValidateCertificateThumbprint();
        }
        /// <summary>
        /// Performs the Perform Operation with specified channel reference
        /// </summary>
        protected override void PerformOperation(IServiceManagement channel)
        {
            var certificate = channel.GetCertificate(SubscriptionId, HostedServiceName,
                                                         CertificateAlgorithm, CertificateThumbprint);
            this.OperationResponse = certificate;
        }

    }

    /// <summary>
    /// This class defines the command definition to add the certificate to the hosted service specified as the input paramter and the
    /// result performs the operation to add the certificate to that particular hosted service.
    /// </summary>
    internal class AddCertificatesCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            // The certificate file path and format must pass these checks before PerformOperation
            // reads the file.
            return ValidateHostedServiceName(true)
                && ValidateCertificateFilePath()
                && ValidateCertificateFormat();
        }

        /// <summary>
        /// Performs the Perform Operation with specified channel reference
        /// </summary>
        protected override void PerformOperation(IServiceManagement channel)
        {
            // CertificateFormat and CertificateFile are read through CloudServiceOperation itself,
            // not through this instance.
            var certificateFile = new CertificateFile
            {
                CertificateFormat = CloudServiceOperation.CertificateFormat,
                Password = CertificatePassword,
            };
            // The whole file is read into memory and sent as base64 together with its format and
            // password.
            certificateFile.Data = Convert.ToBase64String(File.ReadAllBytes(CloudServiceOperation.CertificateFile));
            channel.AddCertificates(SubscriptionId, HostedServiceName, certificateFile);
        }
    }

    /// <summary>
    ///  This class indicates the DeleteCertificateCommand that performs operations to delete the certificates associated with
    ///  the hosted service name specified as the input parameter
    /// </summary>
    internal class DeleteCertificateCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateHostedServiceName(true)
                && ValidateCertificateAlgorithm()
                && ValidateCertificateThumbprint();
        }

        /// <summary>
        /// Performs the Perform Operation by accessing the IServiceManagement class.
        /// </summary>
        protected override void PerformOperation(IServiceManagement channel)
        {
            // Uses the same identifiers as GetCertificateCommand; Validate has already checked all
            // three.
            channel.DeleteCertificate(SubscriptionId, HostedServiceName, CertificateAlgorithm, CertificateThumbprint);
        }


    }
}

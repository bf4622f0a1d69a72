/*
 * Extends the WCF service host so that, after the standard configuration loads, a custom section
 * can add certificate settings. The service's entry is found by the service description's name.
 * The entry can supply a server certificate and a list of accepted client certificates, which a
 * custom validator then checks.
 */
using Jallavik.FileSync.Common.Sync;
using System;
using System.IdentityModel.Selectors;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.ServiceModel.Security;
using IdentityModel = System.IdentityModel.Selectors.X509CertificateValidator;
using Validator = Jallavik.FileSync.Common.Sync.CustomCertificateValidator;


namespace Jallavik.WindowsServices.Core.Sync
{
    public class SecureSyncServiceHost : ServiceHost
    {
        public SecureSyncServiceHost()
            : base()
        {
        }

        public SecureSyncServiceHost(object singletonInstance, params Uri[] baseAddresses)
            : base(singletonInstance, baseAddresses)
        {
        }

        // Create a ServiceHost instance.
        public SecureSyncServiceHost(Type serviceType, params Uri[] baseAddresses)
            : base(serviceType, baseAddresses)
        {
        }

        protected override void ApplyConfiguration()
        {
            // Standard configuration runs first, so the assignments below take precedence over
            // certificate settings it applied.
            base.ApplyConfiguration();

            Section section = Section.GetSection();
            // Without the section or a services collection, the host keeps the base configuration
            // unchanged.
            if (section == null || section.Services == null)
            {
                return;
            }

            ServiceElement serviceElement = section.Services.GetElementByKey(Description.Name);
            if (serviceElement == null)
            {
                return;
            }

            X509Certificate2 serverCert = serviceElement.GetServerCertificate();
            // A null certificate leaves any certificate from the base configuration in place.
            if (serverCert != null)
            {
                Credentials.ServiceCertificate.Certificate = serverCert;
            }

            // Custom validation is switched on only when client certificates are listed; otherwise
            // the existing validation mode stays.
            if (!string.IsNullOrEmpty(serviceElement.ClientCertificates))
            {
                X509ClientCertificateAuthentication cca = Credentials.ClientCertificate.Authentication;
                cca.CertificateValidationMode = X509CertificateValidationMode.Custom;
                cca.CustomCertificateValidator = new Validator(serviceElement.GetClientCertificates());
            }
        }
    }
}

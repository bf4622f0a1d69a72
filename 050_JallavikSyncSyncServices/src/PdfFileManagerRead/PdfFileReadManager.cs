/*
 * Sets up a polled PDF retrieval job when the PdfGeneratorEnabled app setting parses as true. It
 * registers the configuration data and the PdfFileManagerReadService type, named PdfFileRead, in
 * the Unity container. It then gives that type a transparent-proxy interceptor, resolves it, and
 * installs RetrievePdfDocuments as the callback the poll manager runs. Each poll hands the work to
 * the service and then re-arms the timer.
 */
namespace Jallavik.Sync.SyncServices.PdfFileManagerRead
{
    using System.Configuration;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.DataConfiguration;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.InterceptionExtension;

    /// <summary>
    /// TransferManager for PdfFileManagerRead
    /// </summary>
    [Tag("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class PdfFileReadManager : JallavikServicePollManager
    {
        /// <summary>
        /// Initializes a new instance of the PdfFileReadManager class.
        /// </summary>
        /// <param name="ewsContainer">IUnityContainer</param>
        public PdfFileReadManager(IUnityContainer ewsContainer)
            : base(ewsContainer)
        {
            bool pdfEnabled = false;
            // A missing or unparseable setting leaves pdfEnabled false, so nothing is registered
            // and no callback is installed.
            bool.TryParse(ConfigurationManager.AppSettings["PdfGeneratorEnabled"], out pdfEnabled);
            if (pdfEnabled == true)
            {
                Runnable = RetrievePdfDocuments;

                PdfFileManagerReadData pdfrData = new PdfFileManagerReadData();

                pdfrData.Enabled = pdfEnabled;
                pdfrData.Interval = 101;

                _ewsContainer.RegisterInstance<PdfFileManagerReadData>(pdfrData);

                // Registration and interception setup must come before Resolve. Only then is the
                // resolved service built with pdfrData and wrapped in the proxy that applies its
                // Log Policy handler.
                _ewsContainer.RegisterType<IJallavikService, PdfFileManagerReadService>(
                        "PdfFileRead",
                        new InjectionConstructor(_ewsContainer, pdfrData));

                _ewsContainer.Configure<Interception>().SetInterceptorFor<PdfFileManagerReadService>(
                    "PdfFileRead", new TransparentProxyInterceptor());

                this._readService = (PdfFileManagerReadService)ewsContainer.Resolve<IJallavikService>("PdfFileRead");
            }
        }

        /// <summary>
        /// Gets a PdfFileManagerReadService Instance.
        /// </summary>
        public PdfFileManagerReadService Service
        {
            get
            {
                return (PdfFileManagerReadService)this._readService;
            }
        }

        /// <summary>
        /// Retrieves the pdf documents that are ready for download.
        /// </summary>
        /// <param name="stateInfo">ServiceSpecificConfigData</param>
        private void RetrievePdfDocuments(object stateInfo)
        {
            ServiceSpecificConfigData siteConfigData = (ServiceSpecificConfigData)stateInfo;
            DebugWriter.WriteLine("dynamic", "Entered");
            try
            {
                // The work is skipped when no service was resolved or its configuration data is
                // disabled.
                if (this._readService != null && this._readService.ConfigurationData.Enabled)
                {
                    Service.RetrievePdfDocuments(siteConfigData);
                }
            }
            finally
            {
                // Polling continues from the finally block, so the next poll is scheduled even
                // when retrieval throws.
                if (siteConfigData.Timer != null)
                {
                    siteConfigData.Timer.ContinuePolling();
                }
            }
        }
    }
}

/*
 * Asks a PDF generator web service which documents are ready for a given server, and hands each
 * one to a single shared background download worker. RetrievePdfDocuments makes the request.
 * GetPdfFile then walks the array, records a generation error in the site database for documents
 * that failed creation or opening, and starts the worker for each document. Because one worker is
 * reused, the loop waits for it to go idle before loading the next document and configuration into
 * it. The class attributes attach the Log Policy exception handler when an instance is built
 * through an interception proxy.
 */
namespace Jallavik.Sync.SyncServices.PdfFileManagerRead
{
    using System;
    using System.Configuration;
    using System.IO;
    using System.ServiceModel;
    using System.Threading;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.DataConfiguration;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.SyncServices.PdfGeneratorServiceReference;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.InterceptionExtension;

    /// <summary>
    /// Service implementation of the PdfFileRead folder.
    /// </summary>
    [Tag("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class PdfFileManagerReadService : JallavikService
    {
        /// <summary>
        /// File transfer service
        /// </summary>
        private FileTransferDownload _fileTransferDownload;

        /// <summary>
        /// Pdf generator web service client
        /// </summary>
        private PdfGeneratorServiceSoapClient pdfGenRequest = new PdfGeneratorServiceSoapClient();

        /// <summary>
        /// Initializes a new instance of the PdfFileManagerReadService class.
        /// </summary>
        /// <param name="container">IUnityContainer</param>
        /// <param name="pdfFileData">PdfFileManagerReadData</param>
        public PdfFileManagerReadService(IUnityContainer container, PdfFileManagerReadData pdfFileData)
            : base(container, pdfFileData)
        {
            try
            {
                _fileTransferDownload = new FileTransferDownload(container);
            }
            catch
            {
                throw;
            }

            // The client's endpoint is replaced with the address from the PdfGenerator app
            // setting.
            this.pdfGenRequest.Endpoint.Address = new System.ServiceModel.EndpointAddress(ConfigurationManager.AppSettings["PdfGenerator"]);
        }

        /// <summary>
        /// Retrieves each pdf that is ready for client download
        /// </summary>
        /// <param name="siteConfigData">site configuration data</param>
        public void RetrievePdfDocuments(ServiceSpecificConfigData siteConfigData)
        {
            Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.DocumentData[] dataArray = null;
            try
            {
                dataArray = this.pdfGenRequest.DocumentsReadyForClient(siteConfigData.ServerID);
            }
            catch
            {
                throw;
            }

            try
            {
                // Nothing is processed when the service reports no documents.
                if (dataArray.Length > 0)
                {
                    GetPdfFile(dataArray, siteConfigData);
                }
            }
            catch
            {
                throw;
            }
        }

        private bool GetPdfFile(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.DocumentData[] dataArray, ServiceSpecificConfigData siteConfigData)
        {
            try
            {
                for (int i = 0; i < dataArray.Length; i++)
                {
                    // A failed document is marked pdfGenerateError in the site database, but the
                    // loop still passes it to the worker below.
                    if (dataArray[i].PdfCreationStatus == PdfGenStatus.failedCreation)
                    {
                        UpdatePdfFileStatus(PublishPDFProgress.pdfGenerateError, dataArray[i].ID, siteConfigData.Database);
                    }

                    if (dataArray[i].PdfCreationStatus == PdfGenStatus.failedOpen)
                    {
                        UpdatePdfFileStatus(PublishPDFProgress.pdfGenerateError, dataArray[i].ID, siteConfigData.Database);
                    }

                    // Polls once a second until the worker is idle, so its document and
                    // configuration are not swapped while a previous transfer is running.
                    while (_fileTransferDownload.IsBusy)
                    {
                        Thread.Sleep(1000);
                    }

                    _fileTransferDownload.DocMetaData = dataArray[i];
                    _fileTransferDownload.ConfigData = siteConfigData;

                    _fileTransferDownload.RunWorkerAsync();
                }
            }
            catch (Exception e)
            {
                // Only the message is kept, so the caller loses the original exception type and
                // stack trace.
                throw new Exception(e.Message);
            }

            return true;
        }

        private void UpdatePdfFileStatus(PublishPDFProgress progress, string ID, string database)
        {
            PdfFileManagerData pdfManager = new PdfFileManagerData();
            // The document ID serves as the asset ID whose publish progress is updated.
            pdfManager.AssetID = ID;
            pdfManager.UpdatePublishPDFProgress(progress, database);
        }
    }
}

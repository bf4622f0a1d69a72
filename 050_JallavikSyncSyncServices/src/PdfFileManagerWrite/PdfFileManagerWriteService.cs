/*
 * Uploads an asset's pending PDF files one after another through a single shared
 * FileTransferUpload worker. DoWork lists the asset's PDF rows that are not uploaded or had an
 * error. For each, it waits until the worker is idle, gives it the request, local path and
 * context, and starts it. The worker reports results back through this service's UpdateAction. A
 * failure while starting a file marks the row uploadError, reports a failed action and rethrows.
 */
using System;
using Jallavik.Sync.SyncServices.PdfGeneratorServiceReference;
using Jallavik.Sync.Framework;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using System.IO;
using Jallavik.FileSync.Common.Utility;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Jallavik.Sync.Entities;

namespace Jallavik.Sync.SyncServices.PdfFileManagerWrite
{
    [TagAttribute("Logger"), ExceptionCallHandler("Log Policy")]
    public class PdfFileManagerWriteService : ActionService
    {
        #region Members

        /// <summary>
        /// One worker serves every file, so DoWork must wait for it to go idle before starting the
        /// next one.
        /// </summary>
        private FileTransferUpload _fileTransferUpload;

        #endregion

        #region Constructor
        public PdfFileManagerWriteService(IUnityContainer ewsContainer)
            : base(ewsContainer)
        {
            try
            {
                _fileTransferUpload = new FileTransferUpload(ewsContainer);
            }
            catch
            {
                throw;
            }
        }
        #endregion

        #region public members

        /// <summary>
        /// Uploads the PDF files of the asset that are not yet uploaded or failed to upload.
        /// </summary>
        /// <param name="siteConfigData"></param>
        /// <param name="contentData"></param>
        public override void DoWork(ServiceSpecificConfigData siteConfigData, ContentActionKey contentData)
        {
            PdfFileManagerDataList pdfFileManagerWriteDataList = new PdfFileManagerDataList();
            foreach (PdfFileManagerData pdfFileManagerData in pdfFileManagerWriteDataList.GetPdfFileManagerDataList(PublishPDFProgress.notUploadedOrError, siteConfigData.Database, contentData.AssetID))
            {
                GetFileRequestStreaming requestStream = new GetFileRequestStreaming();
                // The remote name is the asset ID plus the extension of the row's ID: AssetID "42"
                // with ID "a.pdf" gives "42.pdf".
                requestStream.assetFileName = pdfFileManagerData.AssetID + Path.GetExtension(pdfFileManagerData.ID);
                requestStream.assetID = pdfFileManagerData.AssetID;
                requestStream.clientID = siteConfigData.ServerID;

                try
                {
                    // Polls once a second and blocks the calling thread, because RunWorkerAsync
                    // throws InvalidOperationException while the worker is still busy.
                    while (_fileTransferUpload.IsBusy)
                    {
                        System.Threading.Thread.Sleep(1000);
                    }
                    _fileTransferUpload.FileRequestStream = requestStream;
                    // Forward slashes become backslashes and the row's ID is appended as the file
                    // name: "D:/pdf" with ID "a.pdf" gives "D:\pdf\a.pdf".
                    _fileTransferUpload.LocalFilePath = pdfFileManagerData.Path.Replace("/", "\\") + "\\" + pdfFileManagerData.ID;
                    _fileTransferUpload.FileManagerData = pdfFileManagerData;
                    _fileTransferUpload.Database = siteConfigData.Database;
                    _fileTransferUpload.ContentData = contentData;
                    _fileTransferUpload.Caller = this;
                    _fileTransferUpload.RunWorkerAsync();
                }
                catch (Exception ex)
                {
                    // Only exceptions raised while waiting for, setting up or starting the worker
                    // arrive here; failures during the upload itself are reported by the worker.
                    pdfFileManagerData.UpdatePublishPDFProgress(PublishPDFProgress.uploadError, siteConfigData.Database);

                    ActionResultData arg = new ActionResultData();
                    arg.actionID = contentData.ActionID;
                    arg.database = siteConfigData.Database;
                    arg.failed = 1;
                    arg.message = ex.Message;
                    UpdateAction(arg);
                    // Rethrowing ends the loop, so the remaining rows are not attempted in this
                    // call.
                    throw;
                }
            }
        }

        #endregion
    }
}

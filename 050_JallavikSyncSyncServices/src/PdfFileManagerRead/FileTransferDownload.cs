/*
 * Fetches the PDF for one document from the web service, installs it under the asset's folder and
 * hands the asset to publishing. OnDoWork runs on the inherited background worker. It gets the
 * remote size and reads the asset row for its folder path. It then streams chunks to disk with
 * retries and a one-time chunk-size adjustment, and checks the result before calling CopyPdfFile.
 * CopyPdfFile does the install, the pdfGenerated progress update, the server-side delete and the
 * "Publish" service call, in that order. DocMetaData and ConfigData must be set before the worker
 * starts, because both methods read them.
 */
using System;
using Jallavik.Sync.SyncServices.PdfGeneratorServiceReference;
using Jallavik.Sync.Framework;
using Jallavik.Sync.Entities;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.Utility;
using System.IO;
using System.Threading;
using System.ComponentModel;
using Microsoft.Practices.Unity;
using Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.Sync.SyncServices.PdfFileManagerRead
{
    /// <summary>
    /// Downloads the generated PDF in chunks into a .tmp file. After the hashes match, or once the
    /// whole file is read when no hash check is configured, the file is moved into place and
    /// publish is started.
    /// </summary>
    public class FileTransferDownload : FileTransferBase
    {
        #region Constructor

        public FileTransferDownload(IUnityContainer container)
            : base(container)
        {
        }

        #endregion

        #region Constants

        /// <summary>
        /// Added after the .pdf extension, so the incomplete download sits beside the final path
        /// and CopyPdfFile moves it there only at the end.
        /// </summary>
        static private readonly string _tmpFileExt = ".tmp";
        static private readonly string _pdfFileExt = ".pdf";

        #endregion

        #region Members

        /// <summary>
        /// Identifies the document on the remote side and is passed to every web service call here;
        /// its ID and ClientID also select the local asset row.
        /// </summary>
        private DocumentData _docData;
        /// <summary>
        /// Supplies the database name for the asset lookup and the progress update, and is passed
        /// on to the publish service.
        /// </summary>
        private ServiceSpecificConfigData _siteConfigData;

        #endregion

        #region Properties

        public DocumentData DocMetaData
        {
            get { return _docData; }
            set { _docData = value; }
        }
        public ServiceSpecificConfigData ConfigData
        {
            get { return _siteConfigData; }
            set { _siteConfigData = value; }
        }

        #endregion

        #region BackgroundWorker Overrides

        /// <summary>
        /// Returns with no result if the size lookup fails or retries run out. Throws when the
        /// hashes differ, so the worker completes with an error.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            // Counts loop passes, failed ones included, so the chunk size is recalculated exactly
            // once, when the count reaches SampleForChunkSize.
            int i = 0;

            // Set the start time
            StartTime = DateTime.UtcNow;

            // verify that file exists and get its length
            long remoteFileLength;
            try
            {
                // Any failure here ends the work before the asset lookup or any local file is
                // touched.
                remoteFileLength = WebService.GetFileSize(_docData);
            }
            catch
            {
                return;
            }

            // Offset of the next chunk to request; it moves on only by the bytes actually
            // received.
            int position = 0;

            PdfFileManagerData fileManagerData = new PdfFileManagerData();
            fileManagerData.AssetID = _docData.ID;
            fileManagerData.ClientID = _docData.ClientID;
            // Fills Path for this asset and client. Path is joined directly to the asset ID, so it
            // is expected to end with a directory separator.
            fileManagerData.GetAssetDataForID(_siteConfigData.Database);

            // For Path "D:\pdf\" and AssetID "42" this gives "D:\pdf\42.pdf.tmp".
            LocalFilePath = fileManagerData.Path + fileManagerData.AssetID + _pdfFileExt + _tmpFileExt;

            // A leftover .tmp from an earlier run is removed first, because the stream below opens
            // in Append mode and would otherwise add to the old bytes.
            if (File.Exists(LocalFilePath))
            {
                File.Delete(LocalFilePath);
            }

            using (FileStream localFile = new FileStream(LocalFilePath, FileMode.Append, FileAccess.Write))
            {
                // Stops when every byte is received or cancellation is requested; a cancelled run
                // still falls through to the checks below.
                while (position < remoteFileLength && !CancellationPending)
                {
                    // Example: 4 sampled passes taking 2000 ms give loopsLength 500, so a
                    // 16000-byte chunk with PreferredTransferDuration 1000 becomes 16000 * 1000 /
                    // 500 = 32000, capped at 4,000,000. Math.Max keeps the divisor at least 1 when
                    // passes are faster than a millisecond, and elapsed counts from StartTime, so
                    // it includes the size lookup.
                    if (AutoSetChunkSize && i == SampleForChunkSize)
                    {
                        long elapsed = (long)DateTime.UtcNow.Subtract(StartTime).TotalMilliseconds;
                        long loopsLength = Math.Max(1, elapsed / SampleForChunkSize);
                        ChunkSize = (int)Math.Min(4000000, ChunkSize * PreferredTransferDuration / loopsLength);
                    }
                    try
                    {
                        // download data starting at position to place in filestream
                        var aFile = WebService.RetrievePdfFile(_docData, position, ChunkSize);
                        // Writes exactly what the service returned, which can be shorter than
                        // ChunkSize on the final chunk.
                        localFile.Write(aFile.fileData, 0, aFile.fileData.Length);
                        position += aFile.fileData.Length;
                    }
                    catch
                    {
                        // The position is unchanged, so the next pass asks for the same range
                        // again. With CurrentRetry starting at 0 and MaxRetries 3, the fourth
                        // failure ends the method and leaves the partial .tmp file on disk.
                        if (CurrentRetry++ >= MaxRetries)
                        {
                            localFile.Close();
                            return;
                        }
                    }

                    i++;
                }
            }

            // When checking is enabled, the hash comparison alone decides whether the file is
            // installed.
            if (CheckFileAfterUpload)
            {
                // The local hash is computed on another thread while the remote hash is requested.
                // Join in finally makes sure LocalFileHash is set before the comparison.
                HashThread = new Thread(CheckLocalFileHash);
                HashThread.Start();

                try
                {
                    // A failed call leaves RemoteFileHash at its earlier value, and the comparison
                    // below then decides.
                    RemoteFileHash = WebService.CheckFileHash(_docData.FileName, true);
                }
                catch
                {
                }
                finally
                {
                    HashThread.Join();
                }

                // check that hashes match
                if (LocalFileHash == RemoteFileHash)
                {
                    CopyPdfFile(fileManagerData);
                }
                else
                {
                    // The message goes into e.Result and is then thrown, so the .tmp file is never
                    // moved into place.
                    e.Result = string.Format("Hashes are different!\nLocal hash:  {0}\nServer hash: {1}", LocalFileHash, RemoteFileHash);
                    throw new Exception(e.Result.ToString());
                }
            }
            else if (position >= remoteFileLength)
            {
                CopyPdfFile(fileManagerData);
            }
        }

        #endregion

        /// <summary>
        /// Exceptions from any step reach OnDoWork and so the worker; later steps are then skipped.
        /// When it returns, it returns true.
        /// </summary>
        private bool CopyPdfFile(PdfFileManagerData fileManData)
        {
            try
            {
                string pdfFile = fileManData.Path + fileManData.AssetID + _pdfFileExt;
                if (File.Exists(pdfFile))
                {
                    // File.Move throws if the destination exists, so the old PDF is removed first.
                    File.Delete(pdfFile);
                }
                File.Move(pdfFile + _tmpFileExt, pdfFile);

                fileManData.UpdatePublishPDFProgress(PublishPDFProgress.pdfGenerated, _siteConfigData.Database);

                // The server-side name is the asset ID plus the extension of the row's ID: AssetID
                // "42" with ID "report.docx" gives "42.docx".
                WebService.DeletePdfFile(fileManData.AssetID + Path.GetExtension(fileManData.ID), _docData);

                string assetId = fileManData.AssetID;
                var asyncPublishService = _ewsContainer.Resolve<IActionService>("Publish");
                // The publish action is keyed by the asset ID alone, with -1 in both content
                // fields.
                asyncPublishService.DoWork(_siteConfigData, new ContentActionKey() { ContentID = -1, ContentLanguage = -1, AssetID = assetId});
            }
            catch
            {
                throw;
            }

            return true;
        }
    }

    /// <summary>
    /// Poll settings for the read service. The parameterless constructor uses the fixed name
    /// "PdfFileManagerReadService" and the other takes any name; both pass this class as the type.
    /// </summary>
    public class PdfFileManagerReadData : JallavikServicePollData
    {
        #region c'tors

        public PdfFileManagerReadData()
            : base("PdfFileManagerReadService", typeof(PdfFileManagerReadData))
        {
        }

        public PdfFileManagerReadData(string name)
            : base(name, typeof(PdfFileManagerReadData))
        {
        }

        #endregion
    }
}

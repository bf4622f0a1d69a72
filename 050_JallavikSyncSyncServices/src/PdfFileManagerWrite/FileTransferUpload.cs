/*
 * Sends one local PDF to the web service in chunks and reports the outcome as an action result.
 * The caller sets the request, file manager row, database, content key, caller and LocalFilePath,
 * then starts the background worker. OnDoWork reads the file from offset 0 and fills the shared
 * request with each chunk's offset, length and last-chunk flag before each CreatePdfFile call.
 * With hash checking on, it compares local and remote hashes, marks the row uploaded and reports
 * success or failure through Caller.UpdateAction. Without hash checking, a completed upload
 * records no action result and no progress update.
 */
using System;
using Jallavik.Sync.SyncServices.PdfGeneratorServiceReference;
using Jallavik.Sync.Framework;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.FileSync.Common.Utility;
using System.IO;
using System.Threading;
using System.ComponentModel;
using System.Globalization;
using Microsoft.Practices.Unity;
using Jallavik.Sync.Entities;

namespace Jallavik.Sync.SyncServices.PdfFileManagerWrite
{
    public class FileTransferUpload : FileTransferBase
    {
        #region Members

        /// <summary>
        /// Request reused for every chunk. The caller fills assetFileName, assetID and clientID;
        /// only the chunk fields are rewritten here.
        /// </summary>
        private GetFileRequestStreaming _fileStream;
        private PdfFileManagerData _fileManagerData;
        private string _database;
        private ContentActionKey _contentData;
        /// <summary>
        /// Receives every action result this transfer reports through UpdateAction.
        /// </summary>
        private ActionService _caller;

        #endregion

        #region c'tor

        public FileTransferUpload(IUnityContainer container)
            : base(container)
        {
        }

        #endregion

        #region Properties

        public GetFileRequestStreaming FileRequestStream
        {
            get { return _fileStream; }
            set { _fileStream = value; }
        }

        public PdfFileManagerData FileManagerData
        {
            get { return _fileManagerData; }
            set { _fileManagerData = value; }
        }

        public string Database
        {
            get { return _database; }
            set { _database = value; }
        }

        public ContentActionKey ContentData
        {
            get { return _contentData; }
            set { _contentData = value; }
        }

        public ActionService Caller
        {
            get { return _caller; }
            set { _caller = value; }
        }

        #endregion

        #region BackgroundWorker Overrides

        /// <summary>
        /// Returns without reporting anything if the local file is missing. Throws after reporting
        /// when the hashes differ.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            int i = 0;

            // initialize local file path & name
            LocalFileName = Path.GetFileName(LocalFilePath);

            if (AutoSetChunkSize)
            {
                // Tuning always restarts from 16384 bytes, so each file is measured from the same
                // base size.
                ChunkSize = 16384;
            }

            // verify that file exists and get its length
            if (!File.Exists(LocalFilePath))
            {
                return;
            }
            long fileLength = new FileInfo(LocalFilePath).Length;

            int position = 0;
            // Sized to the chunk size at start; it is replaced only when the size is recalculated.
            byte[] buffer = (new byte[ChunkSize]);
            int bytesRead;

            using (FileStream localFile = new FileStream(LocalFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                // The first read comes before the loop and each later one at the loop's end. An
                // empty file never enters the loop and goes straight to the hash step.
                bytesRead = localFile.Read(buffer, 0, ChunkSize);

                while (bytesRead > 0 && (!CancellationPending))
                {
                    try
                    {
                        //Save current position in file before upload so we can reset back to it if fail
                        _fileStream.bytesRead = bytesRead;
                        _fileStream.fileOffset = position;
                        // Example: a 40000-byte file with 16384-byte chunks sends false at offsets
                        // 0 and 16384. It sends true at 32768, where 7232 bytes bring the total to
                        // 40000.
                        if (position + bytesRead >= fileLength)
                        {
                            _fileStream.isLastChunk = true;
                        }
                        else
                        {
                            _fileStream.isLastChunk = false;
                        }
                        // A short read, normally the final chunk, is copied into an exact-length
                        // array so the service gets no stale bytes from the end of the buffer.
                        if (bytesRead != ChunkSize)
                        {
                            var bytes = new byte[bytesRead];
                            Array.Copy(buffer, bytes, bytesRead);
                            _fileStream.fileData = bytes;
                        }
                        else
                        {
                            // Full chunks send the buffer itself, which the next read overwrites
                            // after this call returns.
                            _fileStream.fileData = buffer;
                        }
                        WebService.CreatePdfFile(_fileStream);

                        if (i == 1)
                        {
                            // Set after the pass-1 chunk is sent. The measurement at pass
                            // SampleForChunkSize + 1 therefore covers exactly SampleForChunkSize
                            // uploads, passes 2 through SampleForChunkSize + 1.
                            StartTime = DateTime.UtcNow;
                        }

                        // Example: 5 samples taking 1000 ms give loopsLength 200, and 16384 *
                        // PreferredTransferDuration 500 / 200 = 40960, never above 4,000,000. The
                        // new buffer takes effect at the read at the end of this pass.
                        if (AutoSetChunkSize && i == SampleForChunkSize + 1)
                        {
                            long elapsed = (long)DateTime.UtcNow.Subtract(StartTime).TotalMilliseconds;
                            long loopsLength = Math.Max(1, elapsed / SampleForChunkSize);
                            ChunkSize = (int)Math.Min(4000000, ChunkSize * PreferredTransferDuration / loopsLength);
                            buffer = (new byte[ChunkSize]);
                        }

                        // Update position with no errors during upload
                        position += bytesRead;
                    }
                    catch (Exception ex)
                    {
                        // Stepping the stream back by the bytes just read makes the read at the
                        // loop's end return the same chunk again; i still increases on retries.
                        // Past MaxRetries, the exception message is reported as a failed action
                        // and the method returns.
                        if (CurrentRetry++ < MaxRetries)
                        {
                            // Set position back to last successful write for retry
                            localFile.Position -= bytesRead;
                        }
                        else
                        {
                            localFile.Close();

                            ActionResultData arg = new ActionResultData();
                            arg.actionID = _contentData.ActionID;
                            arg.database = _database;
                            arg.failed = 1;
                            arg.message = ex.Message;
                            Caller.UpdateAction(arg);
    
                            return;
                        }
                    }
                    bytesRead = localFile.Read(buffer, 0, ChunkSize);
                    i++;
                }
            }

            // Only this branch reports a result after a full upload.
            if (CheckFileAfterUpload)
            {
                // The local hash is computed on its own thread while the remote hash is requested.
                // The Join in finally runs before the early return below as well.
                HashThread = new Thread(CheckLocalFileHash);
                HashThread.Start();

                try
                {
                    // If the remote hash call fails, the method records a failed action and returns
                    // with no progress update.
                    RemoteFileHash = WebService.CheckFileHash(_fileStream.assetFileName, false);
                }
                catch (Exception ex)
                {
                    ActionResultData arg = new ActionResultData();
                    arg.actionID = _contentData.ActionID;
                    arg.database = _database;
                    arg.failed = 1;
                    arg.message = ex.Message;
                    Caller.UpdateAction(arg);

                    return;
                }
                finally
                {
                    HashThread.Join();
                }

                // check that hashes match
                if (LocalFileHash == RemoteFileHash)
                {
                    try
                    {
                        // Progress is set to uploaded before success is reported. If either step
                        // throws, the catch reports a failed action instead.
                        _fileManagerData.UpdatePublishPDFProgress(PublishPDFProgress.uploaded, _database);

                        ActionResultData arg = new ActionResultData();
                        arg.actionID = _contentData.ActionID;
                        arg.database = _database;
                        arg.failed = 0;
                        arg.message = "";
                        Caller.UpdateAction(arg);
                    }
                    catch (Exception ex)
                    {
                        ActionResultData arg = new ActionResultData();
                        arg.actionID = _contentData.ActionID;
                        arg.database = _database;
                        arg.failed = 1;
                        arg.message = ex.Message;
                        Caller.UpdateAction(arg);
                    }
                }
                else
                {
                    // The mismatch is reported as a failed action and then thrown, so the worker
                    // also completes with an error; the row's progress is left unchanged.
                    e.Result = string.Format(CultureInfo.CurrentCulture, "Hashes are different!\nLocal hash:  {0}\nServer hash: {1}", LocalFileHash, RemoteFileHash); 
            
                    ActionResultData arg = new ActionResultData();
                    arg.actionID = _contentData.ActionID;
                    arg.database = _database;
                    arg.failed = 1;
                    arg.message = e.Result.ToString();
                    Caller.UpdateAction(arg);

                    throw new Exception(e.Result.ToString());
                }
            }
        }

        #endregion
    }
}

namespace Jallavik.Sync.SyncServices
{
	using System;
	using System.Threading;
	using System.Security.Cryptography;
    using System.IO;
    using System.Configuration;
    using System.ComponentModel;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
    using Microsoft.Synchronization.Files;
    using Microsoft.Practices.Unity;    // was Microsoft.Practices.ObjectBuilder

	/// <summary>
	/// The base for Sync objects that need to transfer files between hosts.
	/// </summary>
	public abstract class FileTransferBase : BackgroundWorker
	{
		private Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.PdfGeneratorServiceSoapClient _pdfGenRequest;
        private int _numRetries;
        private string _localFileName;
        private DateTime _startTime;
        private Thread _hashThread;
        private string _localFileHash;
        private string _remoteFileHash;
        private string _localFilePath;

		public static IUnityContainer _ewsContainer;
		#region Settings
		private bool _autoSetChunkSize = true;
		private int _chunkSize = 1024 * 16;
		private int _maxRetries = 50;
		private int _averageSample = 5;
		private bool _includeHashVerification = true;
		private int _preferredTransferDuration = 1500;


		/// <summary>
		/// Constructor to build the thread.
		/// </summary>
		/// <param name="container"></param>
		public FileTransferBase(IUnityContainer container)
		{
			_ewsContainer = container;
			WorkerReportsProgress = true;      // BackgroundWorker will know how to call ReportProgress()
			WorkerSupportsCancellation = true; // BackgroundWorker will know how to call cancel
		}

		#endregion

		#region Helper Methods
        protected override void Dispose(bool disposing)
        {
            if (HashThread != null && HashThread.IsAlive)
            {
                HashThread.Abort();
            }

            base.Dispose(disposing);
        }
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            if (HashThread != null && HashThread.IsAlive)
            {
                HashThread.Abort();
            }
            base.OnRunWorkerCompleted(e);

        }
		protected override void OnDoWork(DoWorkEventArgs e)
		{
			try
			{
				WebService.Ping();

				base.OnDoWork(e);
			}
            catch (Exception retryEx)
            {
                throw retryEx;
            }
        }
		#endregion
		protected void CheckLocalFileHash()
		{
			// Generate new hash of file to match target
			SHA1CryptoServiceProvider newHash = new SHA1CryptoServiceProvider();
			byte[] calculatedHashValue;
			using (FileStream newFile = new FileStream(_localFilePath, FileMode.Open, FileAccess.Read, FileShare.Read, 4096))
			{
				// calculate hash on remote
				calculatedHashValue = newHash.ComputeHash(newFile);
			}

			_localFileHash = BitConverter.ToString(calculatedHashValue);
		}
		#region Properties
		/// <summary>
		/// The client for the PDF generator web service.
		/// </summary>
		public Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.PdfGeneratorServiceSoapClient WebService
		{
			get
			{
				if (_pdfGenRequest == null)
				{
					_pdfGenRequest = new Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.PdfGeneratorServiceSoapClient();
					_pdfGenRequest.Endpoint.Address = new EndpointAddress(ConfigurationManager.AppSettings["PdfGenerator"]);
				}
				return _pdfGenRequest;
			}
		}

		/// <summary>
		/// Should the chunk size be adjusted automatically?
		/// </summary>
		public bool AutoSetChunkSize
		{
			get { return _autoSetChunkSize; }
			set { _autoSetChunkSize = value; }
		}

		/// <summary>
		/// The default file chunk size.
		/// </summary>
		public int ChunkSize
		{
			get { return _chunkSize; }
			set { _chunkSize = value; }
		}

		/// <summary>
		/// Number of times to retry the transfer
		/// </summary>
		public int MaxRetries
		{
			get { return _maxRetries; }
			set { _maxRetries = value; }
		}

		/// <summary>
		/// The current retry count.
		/// </summary>
		public int CurrentRetry
		{
			get { return _numRetries; }
			set { _numRetries = value; }
		}

		/// <summary>
		/// The size for adjusting the chunk size.
		/// </summary>
		public int SampleForChunkSize
		{
			get { return _averageSample; }
			set { _averageSample = value; }
		}

		/// <summary>
		/// Should the checksum be compared after the upload is done?
		/// </summary>
		public bool CheckFileAfterUpload
		{
			get { return _includeHashVerification; }
			set { _includeHashVerification = value; }
		}

		/// <summary>
		/// How long should each chunk be attempting to upload.
		/// </summary>
		public int PreferredTransferDuration
		{
			get { return _preferredTransferDuration; }
			set { _preferredTransferDuration = value; }
		}

		/// <summary>
		/// When did the transfer start.
		/// </summary>
		public DateTime StartTime
		{
			get { return _startTime; }
			set { _startTime = value; }
		}

		/// <summary>
		/// The name of the local file.
		/// </summary>
		public string LocalFileName
		{
			get { return _localFileName; }
			set { _localFileName = value; }
		}

		/// <summary>
		/// The thread computing the file hash.
		/// </summary>
		public Thread HashThread
		{
			get { return _hashThread; }
			set { _hashThread = value; }
		}

		/// <summary>
		/// The hash of the local file.
		/// </summary>
		public string LocalFileHash
		{
			get { return _localFileHash; }
			set { _localFileHash = value; }
		}

		/// <summary>
		/// The hash of the remote file.
		/// </summary>
		public string RemoteFileHash
		{
			get { return _remoteFileHash; }
			set { _remoteFileHash = value; }
		}

		/// <summary>
		/// The path of the local file.
		/// </summary>
		public string LocalFilePath
		{
			get { return _localFilePath; }
			set { _localFilePath = value; }
		}
		#endregion
	}
}

/*
 * Holds the status records of one sync run and stores them as XML in a folder next to the
 * executing assembly, with one file for each sync id, operation type and start time.
 * FileSyncStatusInfo carries one record, and the helper normalizes its two paths. Load replaces
 * the list's contents with the records read from that file. Save writes the file on a thread-pool
 * delegate through InternalSave. Both methods build the file name with MakeStatusFilepath, so a
 * list is only found again if its operation type and start time match the ones used when it was
 * saved.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.Reflection;
using System.Threading;

namespace Jallavik.FileSync.Common
{
    public static class FileSyncStatusInfoHelper
    {        
        /// <summary>
        /// Turns forward slashes into backslashes, then halves doubled backslashes in one pass, so
        /// a/b//c.txt becomes a\b\c.txt. A leading network share prefix on either path is kept.
        /// A null instance or empty paths are left alone.
        /// </summary>
        public static void FixPathsForSyncRetry(FileSyncStatusInfo instance) 
        {
                if (instance == null)
            {
                    return;
                }

            if (!string.IsNullOrEmpty(instance.CurrentFilePath))
            {
                instance.CurrentFilePath = instance.CurrentFilePath.Replace("/", @"\");
                instance.CurrentFilePath = FilePathAdjuster.CollapseSeparators(instance.CurrentFilePath);
            }

            if (!string.IsNullOrEmpty(instance.NewFilePath))
            {
                instance.NewFilePath = instance.NewFilePath.Replace("/", @"\");
                instance.NewFilePath = FilePathAdjuster.CollapseSeparators(instance.NewFilePath);
            }
        }
    }

    /// <summary>
    /// Log Info of each File participating in Sync.
    /// </summary>
    [Serializable]
    [DataContract]
	[MessageContract]
    public class FileSyncStatusInfo
    {
		/// <summary>
		/// Stored in the XML under the element name "ChangeElement", not "ChangeData".
		/// </summary>
		[DataMember]
		[MessageHeader]
        public string ChangeData { get; set; }

        [DataMember]
		[MessageBodyMember]
        public string ChangeType { get; set; }

        [DataMember]
		[MessageBodyMember]
		public string CurrentFilePath { get; set; }

        /// <summary>
        /// InternalSave writes the exception's string form and SkipReason; Load reads neither back,
        /// and EWSServerName is never written.
        /// </summary>
        [DataMember]
		[MessageBodyMember]
        public Exception Exception { get; set; }

		 [DataMember]
		 [MessageBodyMember]
		public string NewFilePath { get; set; }

        [DataMember]
        [MessageBodyMember]
        public string EWSServerName { get; set; }

        [DataMember]
        [MessageBodyMember]
        public FileSyncSkipReason? SkipReason { get; set; }
	}


    /// <summary>
    /// List of Files participating in Data Synchronization.
    /// </summary>
    [Serializable]
    [CollectionDataContract]
	public class FileSyncStatusInfoList : List<FileSyncStatusInfo>
	{
		/// <summary>
		/// Part of the status file name; only the constructors set it, so the parameterless
		/// constructor leaves the enum's default value here.
		/// </summary>
		private OperationType _operationType;
		/// <summary>
		/// Defaults to DateTime.MinValue when the parameterless constructor is used.
		/// </summary>
		private DateTime _syncStartTime;
        /// <summary>
        /// Per instance, and only InternalSave takes it; Load reads without it.
        /// </summary>
        private ReaderWriterLock structureHolderLock = new ReaderWriterLock();
        /// <summary>
        /// Static, so saves from every list in the process run one at a time, even when they target
        /// different files.
        /// </summary>
        private static object _internalSaveSyncLock = new object();

        public FileSyncStatusInfoList()
        {
        }

		public FileSyncStatusInfoList(OperationType operationType, DateTime syncStartTime)
        {
            _operationType = operationType;
            _syncStartTime = syncStartTime;
		}

		public FileSyncStatusInfoList(IEnumerable<FileSyncStatusInfo> collection, OperationType operationType, DateTime syncStartTime) : base(collection)
        {
            _operationType = operationType;
            _syncStartTime = syncStartTime;
		}

		public FileSyncStatusInfoList(int capacity, OperationType operationType, DateTime syncStartTime)
            : base(capacity)
        {
            _operationType = operationType;
            _syncStartTime = syncStartTime;
		}

		/// <summary>
		/// A missing file returns at once and leaves the list as it is.
		/// </summary>
		public void Load(string syncId, DateTime currentTime)
		{
			XDocument fileStatusInfoXDocument = null;
            string fileStatusInfoFilePath = MakeStatusFilepath(syncId, _operationType, _syncStartTime);

            if (!System.IO.File.Exists(fileStatusInfoFilePath))
            {
                return;
            }

            try
            {
                // Sharing ReadWrite lets this open succeed while InternalSave holds the file for
                // writing.
                using (FileStream fileStream = File.Open(fileStatusInfoFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    TextReader tr = new StreamReader(fileStream);
                    // A parse failure here happens before Clear, so the list keeps its old
                    // records, and the exception is logged with syncId and currentTime.
                    fileStatusInfoXDocument = XDocument.Load(tr);

                    if (fileStatusInfoXDocument != null)
				{
						// The query is lazy; AddRange runs it after Clear. Descendants also
						// matches records nested at any depth.
						var result = from xElem in fileStatusInfoXDocument.Descendants("FileSyncStatusInfo")
                                 select new FileSyncStatusInfo()
                                 {
                                     ChangeType = XElementParser.GetStringElementValue(xElem, "ChangeType"),
                                     ChangeData = XElementParser.GetStringElementValue(xElem, "ChangeElement"),
                                     CurrentFilePath = XElementParser.GetStringElementValue(xElem, "CurrentFilePath"),
                                     NewFilePath = XElementParser.GetStringElementValue(xElem, "NewFilePath")
                                 };
						// Clearing first makes the file's contents replace the list's records
						// instead of being appended to them.
						this.Clear();
                        AddRange(result);
                    }
                    tr.Close();
                }

            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex,syncId,currentTime);
            }
		}

		public void Save(string syncId)
		{
			Action<string> syncAction = new Action<string>(InternalSave);
			// Returns at once; the caller gets no signal when the write finishes or fails.
			syncAction.BeginInvoke(syncId, new AsyncCallback(InternalSaveCallback), null);
		}

		private void InternalSaveCallback(IAsyncResult result)
		{
			// EndInvoke must be paired with BeginInvoke; it ends the call and rethrows any
			// exception that left InternalSave.
			AsyncResult asyncResult = (AsyncResult)result;
			if (asyncResult.AsyncDelegate != null)
			{
				Action<string> saveCompleted = (Action<string>)asyncResult.AsyncDelegate;
				saveCompleted.EndInvoke(result);
			}
		}

		public void InternalSave(string syncId)
        {
			lock (_internalSaveSyncLock)
			{
				string fileStatusInfoFilePath = MakeStatusFilepath(syncId, _operationType, _syncStartTime);
				// Built before the file lock is taken. A null value gives an empty element, and
				// other objects are written as their ToString text.
				XElement fileStatusInfoXDocument = new XElement("FileSyncStatusInfoList", 
					from p in this
                    select new XElement("FileSyncStatusInfo", 
											new XElement("ChangeType", p.ChangeType), 
											new XElement("ChangeElement", p.ChangeData), 
											new XElement("CurrentFilePath", p.CurrentFilePath),
											new XElement("Exception", p.Exception),
											new XElement("NewFilePath", p.NewFilePath),
											new XElement("SkipReason", p.SkipReason)));

				try
				{
					// Waits at most 1000 ms; a timeout throws, and the catch below logs it.
					structureHolderLock.AcquireWriterLock(1000);
					FileStream fileStream = null;
					FileInfo fileInfo = null;

					if (System.IO.File.Exists(fileStatusInfoFilePath))
					{
						fileInfo = new FileInfo(fileStatusInfoFilePath);
						// The read-only flag is cleared because FileMode.Create cannot overwrite a
						// read-only file.
						if (fileInfo.IsReadOnly)
						{
							fileInfo.IsReadOnly = false;
						}
					}

					// Create truncates any existing file, and sharing Read lets Load open it
					// meanwhile.
					using (fileStream = File.Open(fileStatusInfoFilePath, FileMode.Create, FileAccess.Write, FileShare.Read))
					{
						TextWriter tw = new StreamWriter(fileStream);
						fileStatusInfoXDocument.Save(tw);
                        tw.Flush();
						tw.Close();
					}

                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, syncId);
                }
				finally
                {
                    structureHolderLock.ReleaseWriterLock();
                }
			}
        }

		public static string MakeStatusFilepath(string syncId, OperationType operationType, DateTime syncStartTime)
        {
            string thisAssemblyFilename = Assembly.GetExecutingAssembly().ManifestModule.FullyQualifiedName;
            string localDir = Path.GetDirectoryName(thisAssemblyFilename);
            // Each operation type gets its own subfolder, which is created on first use.
            localDir = Path.Combine(localDir, operationType.ToString());
            if (!Directory.Exists(localDir))
            {
                Directory.CreateDirectory(localDir);
            }

            // ToString follows the current culture and drops milliseconds. Its spaces, slashes,
            // backslashes, colons and dots become underscores, and "_<operationType>_<syncId>.XML"
            // is appended, so two runs of the same id in the same second share one file.
            return Path.Combine(localDir, syncStartTime.ToString().Replace(" ", "_").Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace(".", "_") + "_" + operationType + "_" + syncId + ".XML");
        }

        /// <summary>
        /// Read-only; the value comes only from a constructor.
        /// </summary>
        [DataMember]
        public OperationType OperationType
        {
            get { return _operationType; }
        }

		[DataMember]
		public DateTime SyncStartTime
        {
            get { return _syncStartTime; }
        }
	}
}

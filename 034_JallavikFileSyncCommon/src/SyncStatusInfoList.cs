/*
 * Keeps the status entries of one sync run, stored as an XML file per site path and sync ID, with
 * a process-wide cache of parsed entries keyed by file path. Load copies the cached entries while
 * the file's CacheDependency reports no change; otherwise it parses the file, fills the list and
 * refreshes the cache. Save and both loads share one static lock, so a read never overlaps a
 * write. SaveSyncInformation updates or appends one entry and saves the whole list. MakeFilepath
 * builds a path under a sync folder at the drive root and folds in a file left at a nested
 * location.
 */
#region

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web.Caching;
using System.Xml.Linq;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

#endregion

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// All locks and caches are static, so they are shared by every list in the process. The
    /// data-contract attribute serializes only the entries, as a plain collection.
    /// </summary>
    [Serializable]
    [System.Runtime.Serialization.CollectionDataContractAttribute()]
    public class SyncStatusInfoList : List<SyncStatusInfo>
    {
        /// <summary>
        /// Holds one dependency per status file path. A cache hit needs this entry, an item list
        /// for the same path, and a dependency that has not changed. Only this class touches it,
        /// and it never removes an entry.
        /// </summary>
        static Dictionary<string, CacheDependency> _xmlFileCacheDependencyLookUp = new Dictionary<string, CacheDependency>();

        static object _xmlFileCacheDependencyLookUpSyncLock = new object();

        /// <summary>
        /// Holds the parsed entries per file path. AddRange copies references, so lists loaded from
        /// the same path share entry objects with this cache. A message changed in place by
        /// ReplaceExisting therefore also changes the cached entry.
        /// </summary>
        static Dictionary<string, List<SyncStatusInfo>> _xmlFileItemLookUp = new Dictionary<string, List<SyncStatusInfo>>();

        static object _xmlFileItemLookUpSyncLock = new object();

        /// <summary>
        /// Save holds this lock for the whole write, so overlapping Save calls wait for each other
        /// and each one writes. The loads take it too, so a read cannot interleave with a write.
        /// </summary>
        static object _saveLock = new object();

        /// <summary>
        /// One lock object for every list instance, handed out as SyncLock.
        /// </summary>
        static object _listSyncLock = new object();

        public SyncStatusInfoList() { }

        public SyncStatusInfoList(IEnumerable<SyncStatusInfo> collection) : base(collection) { }

        public SyncStatusInfoList(int capacity) : base(capacity) { }

        /// <summary>
        /// currentTime is used only in the log message when loading fails.
        /// </summary>
        public void Load(string sitePath, string syncId, DateTime currentTime)
        {
            XDocument xFile = null;

            string filepath = SyncStatusInfoListPersister.MakeStatusFilepath(sitePath, syncId);

            // The lock order here is dependency lock, then item lock, then list lock. The reload
            // path below takes the save lock first and then the others, with the list lock nested
            // inside the item lock.
            lock (_xmlFileCacheDependencyLookUpSyncLock)
            {
                lock (_xmlFileItemLookUpSyncLock)
                {
                    if (_xmlFileCacheDependencyLookUp.ContainsKey(filepath) && _xmlFileItemLookUp.ContainsKey(filepath) && !_xmlFileCacheDependencyLookUp[filepath].HasChanged)
                    {
                        lock (_listSyncLock)
                        {
                            Clear();
                            AddRange(_xmlFileItemLookUp[filepath]);
                            // Leaving the nested locks by return releases all three.
                            return;
                        }
                    }
                }
            }

            // A cache miss with no file returns without clearing, so the list keeps whatever it
            // held before.
            if (!File.Exists(filepath))
            {
                return;
            }

            try
            {
                lock (_saveLock)
                {
                    // FileShare.ReadWrite lets the file stay open for writing elsewhere while it
                    // is read.
                    using (FileStream fs = File.Open(filepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    {
                        using (TextReader txtReader = new StreamReader(fs))
                        {
                            xFile = XDocument.Load(txtReader);

                            if (xFile != null)
                            {

                                var statusInfos = from xElem in xFile.Descendants("SyncStatusInfo")
                                                  select new SyncStatusInfo
                                                  {
                                                      // StatusCode, ErrorMessage, DateCreated and
                                                      // StatusMessage must be present, or the query throws
                                                      // and the catch below runs. StatusType is optional
                                                      // and defaults to Information; a value Enum.Parse
                                                      // cannot read makes it throw. DateCreated is parsed
                                                      // with the current culture and then converted to
                                                      // UTC.
                                                      StatusCode = xElem.Attribute("StatusCode").Value,
                                                      ErrorMessage = xElem.Element("ErrorMessage").Value,
                                                      DateCreated = DateTime.Parse(xElem.Element("DateCreated").Value).ToUniversalTime(),
                                                      StatusMessage = xElem.Element("StatusMessage").Value,
                                                      StatusType = xElem.Element("StatusType") != null ? (StatusType)Enum.Parse(typeof(StatusType), xElem.Element("StatusType").Value) : StatusType.Information
                                                  };

                                // ToList runs the query once. If parsing throws here, the
                                // list and the cache entry for this path are left as they were.
                                List<SyncStatusInfo> parsedInfos = statusInfos.ToList();

                                lock (_listSyncLock)
                                {
                                    // Clear takes the list lock itself; taking it again on the
                                    // same thread is allowed because C# locks are re-entrant.
                                    Clear();
                                }

                                lock (_xmlFileItemLookUpSyncLock)
                                {

                                    // The cache keeps the parsed list object; this instance gets
                                    // its own list holding the same entries.
                                    _xmlFileItemLookUp[filepath] = parsedInfos;
                                    lock (_listSyncLock)
                                    {
                                        AddRange(_xmlFileItemLookUp[filepath]);
                                    }
                                }
                                lock (_xmlFileCacheDependencyLookUpSyncLock)
                                {
                                    // This overload always replaces any earlier dependency for the
                                    // path, so HasChanged starts over from this read.
                                    _xmlFileCacheDependencyLookUp[filepath] = new CacheDependency(filepath);
                                }
                            }
                            txtReader.Close();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Every failure is only logged, so the caller cannot tell a failed load from an
                // empty file. A parse failure leaves the list as it was.
                ConsoleWriter.WriteLine(e, args: new object[] { sitePath, syncId, currentTime });
            }
        }

        /// <summary>
        /// Works like the other overload except for the log text and two points. The query is
        /// enumerated at ToList after the list has been cleared, so a malformed entry leaves this
        /// list empty. An existing dependency for the path is kept rather than replaced.
        /// </summary>
        public void Load(string sitePath, string syncId)
        {
            XDocument xFile = null;

            string filepath = SyncStatusInfoListPersister.MakeStatusFilepath(sitePath, syncId);

            lock (_xmlFileCacheDependencyLookUpSyncLock)
            {
                lock (_xmlFileItemLookUpSyncLock)
                {
                    if (_xmlFileCacheDependencyLookUp.ContainsKey(filepath) && _xmlFileItemLookUp.ContainsKey(filepath) && !_xmlFileCacheDependencyLookUp[filepath].HasChanged)
                    {
                        lock (_listSyncLock)
                        {
                            Clear();
                            AddRange(_xmlFileItemLookUp[filepath]);
                            return;
                        }
                    }
                }
            }

            if (!File.Exists(filepath))
            {
                return;
            }

            try
            {
                lock (_saveLock)
                {
                    using (FileStream fs = File.Open(filepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    using (TextReader txtReader = new StreamReader(fs))
                    {
                        xFile = XDocument.Load(txtReader);

                        if (xFile != null)
                        {

                            var statusInfos = from xElem in xFile.Descendants("SyncStatusInfo")
                                              select new SyncStatusInfo
                                              {
                                                  StatusCode = xElem.Attribute("StatusCode").Value,
                                                  ErrorMessage = xElem.Element("ErrorMessage").Value,
                                                  DateCreated = DateTime.Parse(xElem.Element("DateCreated").Value).ToUniversalTime(),
                                                  StatusMessage = xElem.Element("StatusMessage").Value,
                                                  StatusType = xElem.Element("StatusType") != null ? (StatusType)Enum.Parse(typeof(StatusType), xElem.Element("StatusType").Value) : StatusType.Information
                                              };

                            lock (_listSyncLock)
                            {
                                Clear();
                            }

                            lock (_xmlFileItemLookUpSyncLock)
                            {

                                _xmlFileItemLookUp[filepath] = statusInfos.ToList();
                                lock (_listSyncLock)
                                {
                                    AddRange(_xmlFileItemLookUp[filepath]);
                                }
                            }
                            lock (_xmlFileCacheDependencyLookUpSyncLock)
                            {
                                if (!_xmlFileCacheDependencyLookUp.ContainsKey(filepath))
                                {
                                    _xmlFileCacheDependencyLookUp[filepath] = new CacheDependency(filepath);
                                }
                            }
                        }
                        txtReader.Close();
                    }
                }
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine("warning", e.ToString(), 1,
                    args: new object[] {sitePath, syncId});
            }
        }


        /// <summary>
        /// Because the lock is static, locking this blocks every SyncStatusInfoList in the process,
        /// not just this one.
        /// </summary>
        public object SyncLock { get { return _listSyncLock; } }

        /// <summary>
        /// Hides List.Clear rather than overriding it. A call through a List&lt;SyncStatusInfo&gt;
        /// reference runs the base method without this lock.
        /// </summary>
        public void Clear()
        {
            lock (_listSyncLock)
            {
                base.Clear();
            }
        }

        /// <summary>
        /// If a save is already under way, this call waits for it and then writes.
        /// </summary>
        public void Save(string sitePath, string syncId)
        {
            // _saveLock is static, so saves of different files also wait for each other and for
            // any load that is reading a file.
            lock (_saveLock)
            {
                SyncStatusInfoListPersister.Save(sitePath, syncId, this);
            }
        }


        /// <summary>
        /// Makes the filepath of the status xml file
        /// </summary>
        public static string MakeFilepath(string sitePath, string syncId)
        {
            // Example: sitePath C:\web\site with syncId abc gives root C:\ and creates the folder
            // C:\sync\web\site. It returns C:\sync\abc.XML, and the nested file checked below is
            // C:\sync\web\site\abc.XML.
            string rootPath = Path.GetPathRoot(sitePath);
            // String.Replace changes every occurrence of the root text, not only the leading one.
            sitePath = sitePath.Replace(rootPath, rootPath + @"sync\");
            if (!Directory.Exists(sitePath))
            {
                Directory.CreateDirectory(sitePath);
            }
            string correctPathData = rootPath + @"sync\" + syncId + ".XML";
            sitePath += Path.DirectorySeparatorChar + syncId + ".XML";
            // When both files exist, server entries from the nested file are appended if
            // ConnStringHelper finds their connection info unequal to every entry at the root
            // path, and the merged list is written to the root path. When only the nested file
            // exists, it is moved there; otherwise nothing changes.
            if (File.Exists(sitePath) && File.Exists(correctPathData))
            {
                SyncServerInfoList incorrectDataInfo = new SyncServerInfoList();
                incorrectDataInfo.Load(sitePath, false, false, null);
                SyncServerInfoList correctDataInfo = new SyncServerInfoList();
                correctDataInfo.Load(correctPathData, false, false, null);
                foreach (SyncServerInfo serverInfo in incorrectDataInfo)
                {
                    if (!correctDataInfo.Exists(newServerInfo => ConnStringHelper.AreEqual(newServerInfo.ConnectionInfo, serverInfo.ConnectionInfo)))
                        correctDataInfo.Add(serverInfo);

                }
                correctDataInfo.Save(correctPathData, false);

            }
            else
            {
                if (File.Exists(sitePath))
                {
                    File.Move(sitePath, correctPathData);
                }
            }


            //check if the first file(incorrect) exists. If so delete it.
            if (File.Exists(sitePath))
            {
                // After a merge the nested file is still there and is deleted; after a move it is
                // already gone. A failed delete is logged and passed to the exception policy, and
                // the root path is returned anyway.
                try
                {
                    File.Delete(sitePath);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, args: new object[] { sitePath, syncId });
                    ExceptionPolicy.HandleException(ex, "Log Policy");
                }
            }

            return correctPathData;
        }

        /// <summary>
        /// This records one status event and saves the list. A null profile leaves both the list
        /// and the file untouched.
        /// </summary>
        /// <summary>Saves a status given by its code's number.</summary>
        public static void SaveSyncInformation(ISyncProfile syncParams, int syncStatusCode, SyncStatusInfoList instance, StatusType statusType, string statusMessage, string errorMessage)
        {
            // The number is cast without a range check. A value with no enum name becomes its
            // digits in ToString, falls to the default branch of ReplaceExisting, and is appended.
            SaveSyncInformation(syncParams, (SyncStatusCode)syncStatusCode, instance, statusType, statusMessage, errorMessage);
        }

        public static void SaveSyncInformation(ISyncProfile syncParams, SyncStatusCode syncStatusCode, SyncStatusInfoList instance, StatusType statusType = StatusType.Information, string statusMessage = "", string errorMessage = "")
        {
            if (syncParams == null)
            {
                return;
            }

            // For the start, end, failure, progress and transfer codes, an entry with the same
            // code name has only its message updated, so repeated progress reports leave one
            // entry. Every other code appends a new entry dated now in UTC. A null instance throws
            // here or at SyncLock below.
            if (!instance.ReplaceExisting(syncStatusCode.ToString(), statusMessage, syncStatusCode))
            {
                // ReplaceExisting runs outside this lock; only the append is guarded, using the
                // lock shared by all lists.
                lock (instance.SyncLock)
                {
                    instance.Add(new SyncStatusInfo
                    {
                        StatusCode = syncStatusCode.ToString(),
                        ErrorMessage = errorMessage,
                        DateCreated = DateTime.UtcNow,
                        StatusMessage = statusMessage,
                        StatusType = statusType
                    });
                }
            }

            // The whole list is written after every event, including one that only replaced a
            // message.
            instance.Save(syncParams.SitePath, syncParams.SyncID);
        }
    }
}

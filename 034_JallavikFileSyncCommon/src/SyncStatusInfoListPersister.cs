/*
 * Writes a sync status list to an XML file in a status folder under a site path.
 * MakeStatusFilepath builds the file path and creates the folder, and Save uses it. Save first
 * copies the list into an XElement while holding the list's SyncLock, then writes the file while
 * holding a static writer lock. While one Save is running, a static flag makes other calls return
 * without saving. Errors are logged through ConsoleWriter and never thrown to the caller.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using WriterCategories = Jallavik.FileSync.Common.WriterCategories;
namespace Jallavik.FileSync.Common
{
    public static class SyncStatusInfoListPersister
    {
        static System.Threading.ReaderWriterLock structureHolderLock = new System.Threading.ReaderWriterLock();

        /// <summary>
        /// Creates the status folder as a side effect. For example, if the fixed site path is
        /// C:\site and syncId is abc, this returns C:\site\TellaraSyncStatus\abc.XML.
        /// </summary>
        public static string MakeStatusFilepath(string sitePath, string syncId)
        {
            sitePath = WebSitePathHelper.FixSitePath(sitePath);
            sitePath = sitePath + Path.DirectorySeparatorChar + "TellaraSyncStatus";
            if (!Directory.Exists(sitePath))
            {
                Directory.CreateDirectory(sitePath);
            }
            sitePath = sitePath + Path.DirectorySeparatorChar + syncId + ".XML";
            return sitePath;
        }

        static bool _savingCurrently = false;
        static object _saveLock = new Object();
        public static void Save(string sitePath, string syncId, SyncStatusInfoList list)
        {
            // While another save has the flag set, this call returns at once and the caller is not
            // told that nothing was written.
            if (_savingCurrently)
            {
                return;
            }

            _savingCurrently = true;
            try
            {
                lock (_saveLock)
                {
                    string statusFilePath = MakeStatusFilepath(sitePath, syncId);

                    XElement outputNode = null;
                    try
                    {
                        // The list stays locked while the XElement constructor walks the query, so
                        // no other code holding SyncLock can change it mid-walk; null entries are
                        // skipped.
                        lock (list.SyncLock)
                        {
                            outputNode = new XElement("SyncStatusInfoList",
                                                      from p in list
                                                      where p != null
                                                      select new XElement("SyncStatusInfo",
                                                                          new XAttribute("StatusCode", p.StatusCode),
                                                                          new XElement("ErrorMessage", p.ErrorMessage),
                                                                          new XElement("DateCreated", p.DateCreated),
                                                                          new XElement("StatusMessage", p.StatusMessage),
                                                                          new XElement("StatusType", p.StatusType)));
                        }
                    }
                    catch (NullReferenceException ex)
                    {

                        // If building the XML fails, the error is logged and no file is written or
                        // changed.
                        ConsoleWriter.WriteLine(ex);
                        return;
                    }

                    try
                    {
                        // Waits up to 1000 ms for the writer lock. A timeout throws, and the catch
                        // below logs it.
                        structureHolderLock.AcquireWriterLock(1000);

                        FileStream myWriter = null;

                        FileInfo fi = null;
                        fi = new FileInfo(statusFilePath);
                        // Opening with FileMode.Create fails on a read-only file, so the flag is
                        // cleared first.
                        if (fi.Exists && fi.IsReadOnly)
                        {
                            fi.IsReadOnly = false;
                        }

                        // FileMode.Create empties any old file, and FileShare.Read still lets
                        // readers open it during the write.
                        using (myWriter = File.Open(statusFilePath, FileMode.Create, FileAccess.Write,
                                                    FileShare.Read))
                        {
                            TextWriter writer = new StreamWriter(myWriter);
                            try
                            {
                                outputNode.Save(writer);
                            }
                            finally
                            {
                                // Flushing before close makes sure the buffered XML reaches the
                                // stream before the using block disposes it.
                                writer.Flush();
                                writer.Close();
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(WriterCategories.Join("syncstatus", "warning"), ex);
                    }
                    finally
                    {
                        structureHolderLock.ReleaseWriterLock();
                    }

                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(WriterCategories.Join(new string[] { "syncstatus", "warning" }), ex);
            }
            finally
            {
                // The flag is reset even after a failure, so later saves are not blocked.
                _savingCurrently = false;
            }
        }
    }
}

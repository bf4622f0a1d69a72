/*
 * Publishes documents whose scheduled go-live time has arrived or will arrive.
 * PublishGoLiveDocuments calls a stored procedure with the current time, groups the rows by
 * go-live timestamp, logs what it found, and passes the groups to the inherited RunProccessList.
 * For each group, the base class calls DoGoLiveContent, which the constructor stores in _funcToEx,
 * either at once or when the timer reaches that timestamp. DoGoLiveContent then sends the group's
 * ids and languages to the site's content web service in batches.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.Net;
using System.Threading;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.WindowsServices.Core.localhost;

namespace Jallavik.WindowsServices.Core.ProcessContent.GoLiveData
{
    [Serializable]
    [TagAttribute("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class GoLiveDataService : ProcessContentActionService
    {
        public GoLiveDataService(IUnityContainer ewsContainer, GoLiveData goLiveData) : base(ewsContainer, goLiveData) 
        {
            _funcToEx = DoGoLiveContent;
        }

        public void PublishGoLiveDocuments(ServiceSpecificConfigData siteConfigData)
        {
            DebugWriter.WriteLine("golive", "Entered.");

            IDataReader goLiveContent_reader = null;
            ProcessContentDataList dateContentIDLists = null;
            try
            {
                // Version strings are folded to major*10+minor: "9.1" becomes 91 and selects local
                // time, "9.2" becomes 92 and selects UTC, and a null or empty version becomes 0,
                // which also selects local time.
                int majorRelativeVersion = GetMinorVersion(siteConfigData.Version);
                bool useLocalTime = majorRelativeVersion < 92;
                DateTime dateTimeNow = useLocalTime ? DateTime.Now : DateTime.UtcNow;

                DatabaseProviderFactory factory = new DatabaseProviderFactory();
                Database dbObj = factory.Create(siteConfigData.Database);
                DbCommand dbCommand = dbObj.GetStoredProcCommand("get_golive_docs");
                dbObj.AddInParameter(dbCommand, "inDateTime", DbType.DateTime, dateTimeNow);
                // The logged time is formatted as month/day/year plus the long time string, for
                // tracing only.
                DebugWriter.WriteLine("golive",String.Format("Going to execute {0}('{1} {2}')", "get_golive_docs", dateTimeNow.ToString("MM/dd/yyyy"), dateTimeNow.ToLongTimeString()));
                goLiveContent_reader = dbObj.ExecuteReader(dbCommand);
                DebugWriter.WriteLine("golive", "Executed command successfully.");

                // The list constructor logs read errors and swallows them, so a partly read result
                // can still come back here; useLocalTime is passed as its convertToUtc argument.
                dateContentIDLists = new ProcessContentDataList(goLiveContent_reader, siteConfigData.SitePath, useLocalTime);
                if (dateContentIDLists != null && dateContentIDLists.Count > 0)
                {
                    DebugWriter.WriteLine("golive",  String.Format("Retrieved {0} rows", dateContentIDLists.Count));
                    DebugWriter.WriteLine("golive", dateContentIDLists.ToDisplayString());
                }
                else
                {
                    DebugWriter.WriteLine("golive", "No rows returned, will not do anything further.");
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // Releases the reader even if the query or building the list throws.
                if (goLiveContent_reader != null)
                {
                    goLiveContent_reader.Close();
                }
            }

            // Scheduling starts only after the reader is released. RunProccessList logs its own
            // errors instead of throwing, so "Completed." is still written.
            if (dateContentIDLists != null && dateContentIDLists.Count > 0)
            {
                DebugWriter.WriteLine("golive", "Going to RunProccessList() for rows retrieved.");
                RunProccessList(dateContentIDLists);
                DebugWriter.WriteLine("golive", "Finished RunProccessList() for rows retrieved.");
            }

            DebugWriter.WriteLine("golive", "Completed.");
        }

        /// <summary>
        /// Receives one timestamp group. A list from ProcessContentDataList always has at least one
        /// item, and the first item's SitePath serves as the web-service base for all of them.
        /// </summary>
        public void DoGoLiveContent(Object stateInfo)
        {
            DebugWriter.WriteLine("golive", "Entered");
            try
            {
                List<ProcessContentData> contentList = (List<ProcessContentData>)stateInfo;
                List<long> contentIDList = new List<long>();
                List<int> contentLangList = new List<int>();
                string targetWsUrl = "";
                targetWsUrl = contentList[0].SitePath;

                // A blank site path ends the call without contacting the service, so this group's
                // items are not processed.
                if (targetWsUrl != "")
                {
                    DebugWriter.WriteLine("golive", "wsUrl is: " + targetWsUrl);
                    DebugWriter.WriteLine("golive", contentList.Count + " items to process.");
                    // i advances only inside the inner loop, which fills at most _maxWSDocs
                    // entries per batch; with a limit of 100 and 250 items, the three calls carry
                    // 100, 100 and 50.
                    for (int i = 0; i < contentList.Count; )
                    {
                        contentIDList.Clear();
                        contentLangList.Clear();
                        for (int j = 0; (j < SiteDBCommonData._maxWSDocs) && (i < contentList.Count); j++, i++)
                        {
                            contentIDList.Add(contentList[i].ContentData.ContentID);
                            contentLangList.Add(contentList[i].ContentData.ContentLanguage);
                        }
                        try
                        {
                            DebugWriter.WriteLine("golive", "Creating content web service call.");
                            ContentWS wsContent = new ContentWS();
                            wsContent.Credentials = CredentialCache.DefaultCredentials;
                            wsContent.Url = targetWsUrl + SiteDBCommonData._contentWSUrl;
                            // 120000 ms gives each batch call up to two minutes.
                            wsContent.Timeout = 120000;
                            DebugWriter.WriteLine("golive", "Going to execute: DoScheduledContent()");
                            // The two arrays are parallel, so position k holds the id and the
                            // language of the same item.
                            wsContent.DoScheduledContent(contentIDList.ToArray(), contentLangList.ToArray());
                            DebugWriter.WriteLine("golive", "Executed: DoScheduledContent()");
                        }
                        catch (Exception ex)
                        {
                            // The error is logged here and again by the outer catch on its way
                            // out, and the remaining batches are skipped.
                            ConsoleWriter.WriteLine(ex, stateInfo);
                            throw;
                        }
                        // A 100 ms pause follows every batch, the last one included.
                        Thread.Sleep(100);
                    }
                }
                else
                {
                    DebugWriter.WriteLine("golive", "wsUrl is BLANK, exiting...");
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, stateInfo);
                throw;
            }
            finally
            {
                DebugWriter.WriteLine("golive", "Completed");
            }
        }
    }
}

/*
 * Finds content whose end date has passed and sends it to the site's content web service for
 * end-date handling. ArchiveExpiredContent calls a stored procedure with the current time, groups
 * the returned rows by timestamp, and passes the groups to the inherited RunProccessList. That
 * method calls DoArchiveExpiredContent at once for timestamps already past and schedules it for
 * later ones. DoArchiveExpiredContent, which the constructor stores in _funcToEx, splits a group
 * into batches and posts each batch to the web service in turn.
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

namespace Jallavik.WindowsServices.Core.ProcessContent.ExpiredContent
{
    [TagAttribute("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public class ExpiredService : ProcessContentActionService
    {
        public ExpiredService(IUnityContainer container, ExpiredData expiredData) : base(container, expiredData)
        {
            // The base class calls _funcToEx once for every timestamp group, either directly or
            // from its timer, so this is the per-group action.
            _funcToEx = DoArchiveExpiredContent;
        }

        public void ArchiveExpiredContent(ServiceSpecificConfigData siteConfigData)
        {
            IDataReader expiredContent_reader = null;
            ProcessContentDataList dateContentIDLists = null;
            try
            {
                // GetMinorVersion folds a version string into major*10+minor, so "9.1" gives 91
                // and selects local time while "9.2" gives 92 and selects UTC; a missing version
                // gives 0 and so local time.
                int majorRelativeVersion = GetMinorVersion(siteConfigData.Version);
                bool useLocalTime = majorRelativeVersion < 92;
                DateTime dateTimeNow = useLocalTime ? DateTime.Now : DateTime.UtcNow;

                DatabaseProviderFactory factory = new DatabaseProviderFactory();
                Database dbObj = factory.Create(siteConfigData.Database);
                DbCommand dbCommand = dbObj.GetStoredProcCommand("get_expired_content");
                dbObj.AddInParameter(dbCommand, "inDateTime", DbType.DateTime, dateTimeNow);
                expiredContent_reader = dbObj.ExecuteReader(dbCommand);
                // useLocalTime is passed as the list's convertToUtc flag, so for local-time sites
                // each returned date goes through ToUniversalTime.
                dateContentIDLists = new ProcessContentDataList(expiredContent_reader, siteConfigData.SitePath, useLocalTime);
            }
            catch
            {
                throw;
            }
            finally
            {
                // Releases the reader even when the query or the grouping throws.
                if (expiredContent_reader != null)
                {
                    expiredContent_reader.Close();
                    expiredContent_reader = null;
                }
            }

            // Scheduling and any immediate web calls run after the reader has been released,
            // outside the try.
            if (dateContentIDLists != null &&
                dateContentIDLists.Count > 0)
            {
                RunProccessList(dateContentIDLists);
            }
        }

        /// <summary>
        /// Receives one timestamp group as its state object. A group built by
        /// ProcessContentDataList always holds at least one item, and the first item's SitePath is
        /// used as the base address for every batch.
        /// </summary>
        public void DoArchiveExpiredContent(Object stateInfo)
        {
            ConsoleWriter.WriteLine("info", "Entered");
            try
            {
                List<ProcessContentData> contentList = (List<ProcessContentData>)stateInfo;

                // Item dumps are written only when log level 3 is allowed.
                if ((contentList != null) && (contentList.Count > 0) && LogLevel.Allowed(3))
                {
                    ConsoleWriter.WriteLine("info", "The ProcessContentData list values are: ");
                    for (int i = 0; i < contentList.Count; i++)
                    {
                        ConsoleWriter.WriteLine("info", StateExtractor.GetPropertyValues(contentList[i], 500, 3));
                    }
                }

                List<long> contentIDList = new List<long>();
                List<int> contentLangList = new List<int>();
                string targetWsUrl = "";
                targetWsUrl = contentList[0].SitePath;

                if ((targetWsUrl != "") &&
                    (targetWsUrl != ""))
                {
                    // The outer loop has no increment because the inner loop advances i, taking at
                    // most _maxWSDocs items per batch; with a limit of 50 and 120 items, the
                    // batches hold 50, 50 and 20.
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
                            // Each batch gets a fresh proxy. It uses the process's default
                            // credentials, the site path plus the content-service suffix as its
                            // URL, and a 120000 ms (two-minute) timeout.
                            ContentWS wsContent = new ContentWS();
                            wsContent.Credentials = CredentialCache.DefaultCredentials;
                            wsContent.Url = targetWsUrl + SiteDBCommonData._contentWSUrl;
                            wsContent.Timeout = 120000;
                            // Ids and languages go out as parallel arrays, so position k in both
                            // arrays describes the same item.
                            wsContent.DoEndDateAction(contentIDList.ToArray(), contentLangList.ToArray());

                            if (LogLevel.Allowed(2))
                            {
                                if ((contentIDList != null) && (contentIDList.Count > 0) && LogLevel.Allowed(2))
                                {
                                    ConsoleWriter.WriteLine("info", "The contentIDList values are: ");
                                    for (int i_ContentIDList = 0; i_ContentIDList < contentIDList.Count; i_ContentIDList++)
                                    {
                                        ConsoleWriter.WriteLine("info", StateExtractor.GetPropertyValues(contentIDList[i_ContentIDList], 500, 2));
                                    }
                                }
                                if ((contentLangList != null) && (contentLangList.Count > 0) && LogLevel.Allowed(2))
                                {
                                    ConsoleWriter.WriteLine("info", "The contentLangList values are: ");
                                    for (int i_ContentLangList = 0; i_ContentLangList < contentLangList.Count; i_ContentLangList++)
                                    {
                                        ConsoleWriter.WriteLine("info", StateExtractor.GetPropertyValues(contentLangList[i_ContentLangList], 500, 2));
                                    }
                                }
                            }
                        }
                        catch
                        {
                            // A failing batch leaves the method, so later batches of this group
                            // are not sent; when the call came directly from SetResetTimer, that
                            // method logs the error.
                            throw;
                        }

                        // A 100 ms pause follows every batch, the last one included.
                        Thread.Sleep(100);
                    }
                }
            }
            catch
            {
                throw;
            }
        }
    }
}

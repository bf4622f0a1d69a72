/*
 * Builds a date-range order export on a background thread and keeps its progress and result in
 * static fields that any caller can poll. StartThread records the request, date range and
 * provider, then starts RootThread unless a live worker already exists. RootThread pages through
 * orders created in that range, passes the whole list to the export provider, and leaves the bytes
 * in StreamedOutput. ThreadRunning, ThreadStatus and SpinupRequested tell callers whether a run is
 * in progress. A caller should wait for ThreadStatus to become "Finished" before reading
 * StreamedOutput.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Threading;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Export;

    public class CommerceExportHelper
    {
        public class ExportChecker
        {
            #region Public Methods

            /// <summary>
            /// Gets the export checker.
            /// </summary>
            public static ExportChecker GetInstance()
            {
                // Lazily creates one shared checker. All the state it works with is static, so
                // every instance sees the same values.
                if (_instance == null) _instance = new ExportChecker();
                return _instance;
            }

            /// <summary>
            /// Starts the thread.
            /// </summary>
            /// <param name="requestinfo">The request info.</param>
            /// <param name="startDate">The start date.</param>
            /// <param name="endDate">The end date.</param>
            /// <param name="providerType">Type of the provider.</param>
            public void StartThread(EkRequestInformation requestinfo, DateTime startDate, DateTime endDate, string providerType)
            {
                // The static lock makes the check for a live worker and the assignment of the
                // shared parameters a single step for concurrent callers.
                lock (_startLock)
                {
                    SpinupRequested = true;

                    // When a live worker exists, the call returns with the new dates and provider
                    // ignored, but SpinupRequested stays true.
                    if (ThreadOk && MainThread != null && MainThread.IsAlive) // already running
                        return;

                    _requestinfo = requestinfo;
                    StartDate = startDate;
                    EndDate = endDate;
                    ProviderType = providerType;

                    ThreadRunning = true;
                    ThreadStatus = "Running...";

                    // A fresh instance runs the thread body. That has no effect on the data,
                    // because RootThread reads only static fields.
                    ExportChecker processthis = new ExportChecker();
                    MainThread = new Thread(new ThreadStart(processthis.RootThread));
                    MainThread.Priority = ThreadPriority.Lowest;
                    MainThread.SetApartmentState(ApartmentState.STA);
                    ThreadOk = true;
                    MainThread.Start();
                }
            }
            #endregion

            #region Private Methods
            
            /// <summary>
            /// Roots the thread.
            /// </summary>
            private void RootThread()
            {
                // A ThreadAbortException is only logged as a warning and leaves ThreadOk true. Any
                // other exception sets ThreadOk false, so the next StartThread starts a new
                // worker. After a failure ThreadStatus stays "Running....", StreamedOutput stays
                // null and ThreadRunning becomes false.
                try
                {
                    ThreadOk = true;
                    // A worker started without a pending request pauses for one second and exits
                    // without exporting.
                    if (!SpinupRequested)
                    {   // prevents multiple back-to-back calls causing multiple runs
                        Thread.Sleep(1000); 
                        return;
                    }
                    else
                    {
                        ThreadRunning = true;
                        ThreadStatus = "Running....";
                    }

                    // The result of any earlier run is cleared, so pollers see null until this run
                    // completes.
                    StreamedOutput = null;
                    CurrentPage = 1;
                    _orderlist = new List<OrderData>();

                    OrderManager orderManager = new OrderManager(_requestinfo);
                    Criteria<OrderProperty> criteria = new Criteria<OrderProperty>();
                    // Both bounds are inclusive, so an order created exactly at StartDate or at
                    // EndDate is included.
                    criteria.AddFilter(OrderProperty.CreatedDate, CriteriaFilterOperator.GreaterThanOrEqualTo, StartDate);
                    criteria.AddFilter(OrderProperty.CreatedDate, CriteriaFilterOperator.LessThanOrEqualTo, EndDate);
                    PagingInfo paging = new PagingInfo();
                    paging.RecordsPerPage = 100;
                    paging.CurrentPage = CurrentPage;
                    criteria.PagingInfo = paging;

                    // Fetches pages of 100 until a page comes back null or empty. For example, 250
                    // orders arrive as 100, 100 and 50 on pages 1 to 3. Page 4 is empty, which
                    // ends the loop with 250 orders collected.
                    while (true)
                    {
                        List<OrderData> orders = orderManager.GetList(criteria);
                        if (orders == null || orders.Count <= 0)
                        {
                            break;
                        }
                        else
                        {
                            for (int i = 0; i < orders.Count; i++)
                            {
                                _orderlist.Add(orders[i]);
                            }
                        }
                        
                        CurrentPage++;
                        paging.CurrentPage = CurrentPage;
                    }

                    ExportManager emgr = new ExportManager();
                    emgr.SetProvider(ProviderType);
                    // The provider named by ProviderType receives the full in-memory list and
                    // returns the file contents as bytes.
                    StreamedOutput = emgr.ExportToFile(_orderlist,_requestinfo);
                    ThreadRunning = false;
                    // Clearing the request flag means a worker started later for this same request
                    // exits after its pause instead of exporting again.
                    SpinupRequested = false;
                    ThreadStatus = "Finished";
                    GC.Collect();
                    GC.Collect();
                    GC.Collect();
                }
                catch (ThreadAbortException ex)
                {
                    EkException.LogException(ex, System.Diagnostics.EventLogEntryType.Warning);
                }
                catch (Exception ex)
                {
                    ThreadOk = false;
                    EkException.LogException(ex);
                }
                finally
                {
                    ThreadRunning = false;
                }
            }
            #endregion
            #region Private Members

            private static ExportChecker _instance = null;
            private static readonly object _startLock = new object();
            private static EkRequestInformation _requestinfo = null;
            private static List<OrderData> _orderlist = null;
            private static int CurrentPage = 1;
            #endregion

            #region Public Fields

            public static bool ThreadOk = false;
            public static bool SpinupRequested = false;
            public static bool ThreadRunning = false;
            public static string ThreadStatus = string.Empty;
            public static DateTime StartDate = DateTime.MinValue;
            public static DateTime EndDate = DateTime.MaxValue;
            public static Thread MainThread = null;
            public static byte[] StreamedOutput = null;
            public static string ProviderType = string.Empty;
            #endregion
        }
    }
}

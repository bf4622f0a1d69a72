/*
 * Base class for services that act on content at set times. A subclass puts its per-group action
 * in _funcToEx. RunProccessList then walks a ProcessContentDataList and calls SetResetTimer for
 * each group, which either runs the action at once for timestamps already past or adds a one-shot
 * job to a shared ScheduleTimer; the timer is started once every group has been handled.
 * GetMinorVersion turns a version string into the number subclasses use to choose local time or
 * UTC, and Dispose releases the timer.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Web.Services.Protocols;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.Scheduler.Items;
using Jallavik.FileSync.Common.Scheduler.Timers;
using Microsoft.Practices.Unity;

namespace Jallavik.WindowsServices.Core.ProcessContent
{
    [Serializable]
    public abstract class ProcessContentActionService : Jallavik.Sync.SyncServices.JallavikService, IDisposable
    {
        /// <summary>
        /// Must be set in the subclass constructor before RunProccessList runs, because
        /// SetResetTimer either calls it directly or hands it to the timer.
        /// </summary>
        public Jallavik.Sync.SyncServices.ActionService.RunProcess _funcToEx;
        /// <summary>
        /// Created on the first RunProccessList and reused afterwards, so jobs from successive runs
        /// all land on the same timer.
        /// </summary>
        protected ScheduleTimer _serviceDataTimer;

        public ProcessContentActionService(IUnityContainer container, Jallavik.Sync.SyncServices.JallavikServiceData serviceData) : base(container, serviceData) { }

        public void RunProccessList(ProcessContentDataList dataList)
        {
            DebugWriter.WriteLine("dynamic", "Entered.");
            try
            {
                if (_serviceDataTimer == null)
                {
                    _serviceDataTimer = new ScheduleTimer();
                }

                foreach (KeyValuePair<DateTime, List<ProcessContentData>> dateContentDataList in dataList)
                {
                    DebugWriter.WriteLine("dynamic", "Got dateContentDataList");

                    SetResetTimer(ref _serviceDataTimer, dateContentDataList);
                    DebugWriter.WriteLine("dynamic", "Executed SetResetTimer()");
                }

                // Start is called after every group has been handled, even when all of them ran
                // immediately and no job was added.
                _serviceDataTimer.Start();
                DebugWriter.WriteLine("dynamic", "Executed _serviceDataTimer.Start()");
            }
            catch (Exception ex)
            {
                // Errors are logged and not rethrown, so the caller gets a normal return.
                ConsoleWriter.WriteLine(ex, dataList);
            }
            finally
            {
                DebugWriter.WriteLine("dynamic", "Completed.");
            }
        }

        /// <summary>
        /// The ref parameter receives the field by reference and shares its name, so the body works
        /// on that same timer.
        /// </summary>
        protected void SetResetTimer(ref ScheduleTimer _serviceDataTimer, KeyValuePair<DateTime, List<ProcessContentData> > dateContentDataList)
        {
            DebugWriter.WriteLine("dynamic", "Entered.");
            try
            {
                object[] parameter = {
                    dateContentDataList.Value,
                };

                // A timestamp strictly before now runs at once on the calling thread; a timestamp
                // equal to now or later is scheduled.
                DateTime currentDateTime = DateTime.UtcNow;
                if (currentDateTime > dateContentDataList.Key)
                {
                    DebugWriter.WriteLine("dynamic", "The list key is less than current date and time.");
                    _funcToEx(dateContentDataList.Value);
                    DebugWriter.WriteLine("dynamic", "Executed _funcToEx() which is: " + _funcToEx.GetType().FullName);
                }
                else 
                {
                    DebugWriter.WriteLine("dynamic", "The list key is greater than OR equal to the current date and time.");
                    // The job gets the group wrapped in a one-element object array as its
                    // arguments.
                    _serviceDataTimer.AddJob(ResetTime(new ExecTime(dateContentDataList.Key)), _funcToEx, parameter);
                    DebugWriter.WriteLine("dynamic", "Added job to _serviceDataTimer.");
                }
            }
            catch (SoapException soapException)
            {
                // Web-service faults from an immediate run are logged as warnings and not
                // rethrown, so the remaining groups are still handled.
                ConsoleWriter.WriteLine("warning", soapException.ToString(), _serviceDataTimer, dateContentDataList);
            }
            catch (WebException webException)
            {
                ConsoleWriter.WriteLine("warning", webException.ToString(), _serviceDataTimer, dateContentDataList);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, _serviceDataTimer, dateContentDataList);
            }
            finally
            {
                DebugWriter.WriteLine("dynamic", "Completed.");
            }
        }

        public SingleEvent ResetTime(ExecTime contentData)
        {
            return new SingleEvent(contentData.GoLiveDate);
        }

        public void Dispose()
        {
            if (_serviceDataTimer != null)
            {
                _serviceDataTimer.Dispose();
            }
        }

        /// <summary>
        /// Splits on dots, dropping empty parts, and returns major*10+minor. So "9.2" gives 92,
        /// "9.12" gives 102, "9" gives 9, and "9.x" gives 9 because a non-numeric minor is ignored.
        /// A null or empty string gives 0, and a non-numeric first part makes int.Parse throw
        /// FormatException.
        /// </summary>
        public int GetMinorVersion(string cmsVersion)
        {
            int convertedVersion = 0;
            if (string.IsNullOrEmpty(cmsVersion))
            {
                return convertedVersion;
            }

            string[] splitVersion = cmsVersion.Split(new string[] { "." }, StringSplitOptions.RemoveEmptyEntries);
            if (splitVersion.Length > 0)
            {
                convertedVersion = int.Parse(splitVersion[0]);
            }
            int minor;
            if (splitVersion.Length > 1)
            {
                if (int.TryParse(splitVersion[1], out minor))
                {
                    convertedVersion = (convertedVersion * 10) + minor;
                }
            }
            return convertedVersion;
        }
    }
}

/*
 * Runs one scheduled job per configured site database. StartService pairs each site setting with
 * the server-to-database map, fills a ServiceSpecificConfigData for each match, and hands it to
 * SetResetTimer. SetResetTimer schedules the inherited _funcToEx at the time parsed from
 * AbsoluteTime and also runs it once immediately. The timers are kept in _serviceDataTimerList so
 * StopService can stop, clear and dispose them before calling the base stop. base.StartService
 * runs before anything reads _siteDbCommonData or _readService, and each public path logs
 * exceptions to the console instead of rethrowing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.FileSync.Common.Scheduler;
using Jallavik.FileSync.Common.Scheduler.EventManager;
using Jallavik.FileSync.Common.Scheduler.Items;
using Jallavik.FileSync.Common.Scheduler.Timers;
using Jallavik.Sync.SyncServices;
using Jallavik.WindowsServices.Core.ProcessContent;
using Microsoft.Practices.Unity;


#region JallavikServiceEventManager Class
namespace Jallavik.WindowsServices.Core
{
    public abstract class JallavikServiceEventManager : JallavikServiceManager
    {
        /// <summary>
        /// One ScheduleTimer per site database that matched an entry from GetDatabaseIDs; null
        /// before StartService and after StopService or Dispose.
        /// </summary>
        protected List<ScheduleTimer> _serviceDataTimerList;

        public JallavikServiceEventManager(IUnityContainer ewsContainer)
            : base(ewsContainer)
        {
        }

        #region IDisposable Members

        /// <summary>
        /// Drops the timer list without stopping the timers, then runs the base disposal;
        /// StopService is what actually stops them.
        /// </summary>
        public void Dispose()
        {
            _serviceDataTimerList = null;

            base.Dispose();
            Jallavik.FileSync.Common.ConsoleWriter.WriteLine("startup", "Object Disposed.");
        }

        #endregion

        #region Properties

        public Jallavik.WindowsServices.Core.ProcessContent.RunCMSJobManager.JobData ServiceEventData
        {
            // Casts the same ConfigurationData that StartService casts to
            // JallavikServiceProcessData; if the object is not a JobData this throws
            // InvalidCastException.
            get { return (Jallavik.WindowsServices.Core.ProcessContent.RunCMSJobManager.JobData)_readService.ConfigurationData; }
        }   

        #endregion

        #region StopService override

        public override void StopService()
        {
            try
            {
                if (this._serviceDataTimerList != null)
                {
                    foreach (ScheduleTimer s in _serviceDataTimerList)
                    {
                        // Each timer is stopped before its jobs are cleared and it is disposed. An
                        // exception here skips the remaining timers and base.StopService, since
                        // the single catch only logs.
                        if (s != null)
                        {
                            s.Stop();
                            s.ClearJobs();
                            s.Dispose();
                        }
                    }
                    _serviceDataTimerList = null;
                }
                base.StopService();
            }
            catch (Exception e)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("startup", "Error in StopService(): " + e.ToString());
            }
        }

        #endregion

        #region StartService override

        public override void StartService()
        {
            try
            {
                // Runs the base start first; the code below reads _siteDbCommonData and
                // _readService.
                base.StartService();

                // The capacity is only a hint; the list grows by one for each matching entry
                // below.
                this._serviceDataTimerList = new List<ScheduleTimer>(_siteDbCommonData.GetDatabaseIDs().Count);

                Dictionary<string, string> databaseIDs = new Dictionary<string, string>();

                foreach (SiteDbSettings siteDbSettings in _siteDbCommonData.SiteDbConfigList)
                {
                    ScheduleTimer serviceDataTimer = new ScheduleTimer();
                    ServiceSpecificConfigData configData = new ServiceSpecificConfigData();
                    serviceDataTimer.Error += new ExceptionEventHandler(serviceDataTimer_Error);

                    // Re-read for every site; the dictionary maps a server id key to a database
                    // name value.
                    databaseIDs = _siteDbCommonData.GetDatabaseIDs();

                    foreach (KeyValuePair<string, string> kvp in databaseIDs)
                    {
                        // Only entries whose database name equals the site's Name configure this
                        // timer; a site with no match leaves its timer created but never started
                        // or stored.
                        if (kvp.Value == siteDbSettings.Name)
                        {
                            configData.Database = kvp.Value;
                            configData.SitePath = siteDbSettings.SitePath;
                            configData.WebSitePath = siteDbSettings.WebConfigSitePath;
                            configData.Version = siteDbSettings.Version;
                            configData.VersionInstallBuild = siteDbSettings.VersionInstallBuild;
                            configData.ServerID = kvp.Key;

                            // The schedule string and enabled flag come from the service's process
                            // configuration and are the same for all sites.
                            var data = (JallavikServiceProcessData)_readService.ConfigurationData;
                            configData.AbsoluteTime = data.AbsoluteTime;
                            configData.Enabled = data.Enabled;

                            SetResetTimer(ref serviceDataTimer, configData);

                            _serviceDataTimerList.Add(serviceDataTimer);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("startup",
                    "StartService() | Exception: " + e.ToString());
            }
        }

        #endregion

        private delegate void TickHandler(DateTime tick);
        
        #region serviceDataTimer_Error

        /// <summary>
        /// Writes the message and stack trace to the event log as an error, and the full exception
        /// text to the console.
        /// </summary>
        private void serviceDataTimer_Error(object sender, ExceptionEventArgs ex)
        {
            FileSync.Common.JallavikL4EventLogger.Logger.WriteEntry(ex.Error.Message + ex.Error.StackTrace, System.Diagnostics.EventLogEntryType.Error);
            Jallavik.FileSync.Common.ConsoleWriter.WriteLine(String.Format("Service Data Timer Error: {0}", ex.Error.ToString()));
        }        

        #endregion

        #region SetResetTimer

        /// <summary>
        /// Stopping the timer and clearing its jobs before adding the new one means a repeat call
        /// replaces the schedule instead of adding a second job. The config object is the job's
        /// single parameter. After starting, _funcToEx also runs once on the calling thread, so
        /// work happens at service start and not only at the scheduled time; an exception from it
        /// is logged and swallowed.
        /// </summary>
        private void SetResetTimer(ref ScheduleTimer serviceDataTimer, ServiceSpecificConfigData configData)
        {
            try
            {
                object[] paramObj = new object[] { configData };

                serviceDataTimer.Stop();
                serviceDataTimer.ClearJobs();
                serviceDataTimer.AddJob(ResetTime(configData), _funcToEx, paramObj);
                serviceDataTimer.Start();

                _funcToEx(configData);
            }
            catch (Exception ex)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("startup",
                    "SetResetTimer() | Exception: " + ex.ToString());
            }
        }

        #endregion

        protected override void RunCommands(object stateInfo)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        
        #region ResetTime

        /// <summary>
        /// Splits AbsoluteTime on '|' and passes the first two parts to ScheduledTime; for "a|b"
        /// that is ScheduledTime("a", "b"), and parts after the second are ignored. A value with no
        /// '|' or a null value throws inside the try, is logged, and the method returns null.
        /// </summary>
        public ScheduledTime ResetTime(ServiceSpecificConfigData configData)
        {
            try
            {
                string timeConfig = configData.AbsoluteTime;
                string[] confTimes = timeConfig.Split('|');
                return new ScheduledTime(confTimes[0], confTimes[1]);
            
            }
            catch (Exception ex)
            {
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("startup",
                    "Exception in StartService(): " + ex.ToString());
            }
            return null;
        }
        #endregion
    }
}
#endregion

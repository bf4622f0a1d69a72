/*
 * Runs a polled service once for each configured site database. StartService builds a config
 * record with its own timer for each site, starts every timer and runs the work once at once. Each
 * timer tick goes through RunCommands, which pauses that timer and hands the config to the
 * _funcToEx delegate on a task. StopService stops and disposes the timers. _readService and
 * _funcToEx must be set before StartService, because both are read there.
 */
namespace Jallavik.Sync.SyncServices
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.DataConfiguration;
    using Microsoft.Practices.Unity;    // was Microsoft.Practices.ObjectBuilder
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	public class JallavikServicePollManager : JallavikServiceManager
	{
		protected List<JallavikServicesTimer> _serviceDataTimerList;

		public JallavikServicePollManager(IUnityContainer ewsContainer)
			: base(ewsContainer)
		{
		}

		/// <summary>
		/// Converts the configured interval from seconds to milliseconds and falls back to one
		/// second when it is zero; for example, 30 gives 30000 and 0 gives 1000.
		/// </summary>
		public int ReadAppSettingInterval()
		{
			// Interval passed in seconds we want milliseconds.
			int retVal = 1000;
			if (ServicePollData.Interval != 0)
			{
				retVal = ServicePollData.Interval;
				retVal *= 1000;
			}
			return retVal;
		}

		public new void Dispose()
		{
			_serviceDataTimerList = null;
			base.Dispose();
		}

		public JallavikServicePollData ServicePollData
		{
			get
			{
				// The cast throws when the service's configuration data is not a
				// JallavikServicePollData.
				return (JallavikServicePollData)_readService.ConfigurationData;
			}
		}

		public override void StopService()
		{
			// Stop all timers.
			if(_serviceDataTimerList != null)
			{
				ConsoleWriter.WriteLine(string.Format("There are {0} timers to be stopped.", _serviceDataTimerList.Count));
				foreach(JallavikServicesTimer ekTimer in _serviceDataTimerList)
				{
					if(ekTimer != null)
					{
						ekTimer.StopPolling();
						ekTimer.Dispose();
					}
				}
				ConsoleWriter.WriteLine("Stopped all timers.");
				// Setting the list to null makes a second StopService call skip this block.
				_serviceDataTimerList.Clear();
				_serviceDataTimerList = null;
			}
			base.StopService();
		}

		protected override void RunCommands(object stateInfo)
		{
			ServiceSpecificConfigData siteConfigData = (ServiceSpecificConfigData)stateInfo;
			{
				// Configs that are disabled or have no timer are skipped.
				if((siteConfigData.Timer != null) && siteConfigData.Enabled)
				{
					string databaseName = siteConfigData.SectionName;
					if(siteConfigData.Enabled)
					{
						// The timer is paused before the work is queued, so a later tick does not
						// start a second run for the same site while this one is busy; nothing
						// here resumes it.
						siteConfigData.Timer.PausePolling();
						Task.Factory.StartNew(() =>
						{
							_funcToEx(siteConfigData);
						}, TaskCreationOptions.PreferFairness);  // Added the second param to try to lower thread consumption.
					}
				}
			}
		}

		public override void StartService()
		{
			base.StartService();

			// Read in all the configuration this service should use.
			_serviceDataTimerList = new List<JallavikServicesTimer>(_siteDbCommonData.GetDatabaseIDs().Count);
			// Create a list of the config before we start running it...just in case.
			List<ServiceSpecificConfigData> readConfigList = new List<ServiceSpecificConfigData>();
			// Now just set up a timer for each configuration that will handle this service.
			foreach (SiteDbSettings siteSetting in _siteDbCommonData.SiteDbConfigList)
			{
				JallavikServicesTimer ekTimer = new JallavikServicesTimer();
				ServiceSpecificConfigData tempReadConfig = new ServiceSpecificConfigData();
				tempReadConfig.Timer = ekTimer;
                tempReadConfig.SitePath = siteSetting.SitePath;
				tempReadConfig.WebSitePath = siteSetting.WebConfigSitePath;
                tempReadConfig.Version = siteSetting.Version;
                tempReadConfig.VersionInstallBuild = siteSetting.VersionInstallBuild;
				
				// Site settings are matched to database IDs by name, and the key is used as the
				// server ID. A server ID already taken by an earlier config ends the search, so
				// each server ID gets at most one config.
				foreach (KeyValuePair<string, string> kvp in _siteDbCommonData.GetDatabaseIDs())
				{
					if (kvp.Value == siteSetting.Name)
					{
						bool dbNameExistsForServer = false;
						foreach(ServiceSpecificConfigData readConfig in readConfigList)
						{
							if(readConfig.ServerID == kvp.Key)
							{
								dbNameExistsForServer = true;
							}
						}
						if(dbNameExistsForServer)
						{
							// We already have a timer and a service for this database - go ahead and break out of this for statement.
							break;
						}
                        tempReadConfig.Database = kvp.Value;
                        tempReadConfig.SitePath = siteSetting.SitePath;
					    tempReadConfig.ServerID = kvp.Key;
						tempReadConfig.WebSitePath = siteSetting.WebConfigSitePath;
                        tempReadConfig.Version = siteSetting.Version;
                        tempReadConfig.VersionInstallBuild = siteSetting.VersionInstallBuild;
						// Only ManageContentData and PdfFileManagerReadData configurations are
						// added; for any other type the site gets no config and its timer is never
						// started.
						if (_readService.ConfigurationData.GetType() == typeof(ManageContent.ManageContentData))
						{
							ManageContent.ManageContentData _specificReadService = (ManageContent.ManageContentData)_readService.ConfigurationData;
							tempReadConfig.Interval = _specificReadService.Interval;
							tempReadConfig.ServerCount = _specificReadService.ServerCount;
							tempReadConfig.Services = _specificReadService.Services;
							tempReadConfig.Enabled = _specificReadService.Enabled;
							readConfigList.Add(tempReadConfig);
							break;
						}
						else if (_readService.ConfigurationData.GetType() == typeof(PdfFileManagerRead.PdfFileManagerReadData))
						{
							PdfFileManagerRead.PdfFileManagerReadData _specificReadService = (PdfFileManagerRead.PdfFileManagerReadData)_readService.ConfigurationData;
							tempReadConfig.Enabled = _specificReadService.Enabled;
							tempReadConfig.Interval = _specificReadService.Interval;
							readConfigList.Add(tempReadConfig);
							break;
						}

						break;
					}
				}
			}

			// Now we can start running the timers.
			foreach(ServiceSpecificConfigData readConfigData in readConfigList)
			{
				// Interval is in seconds, so 60 becomes a 60000 ms period. RunCommands is also
				// called directly so that the first run does not wait a full interval.
				readConfigData.Timer.StartPolling(RunCommands, readConfigData, readConfigData.Interval * 1000); // Multiple by 1000 for seconds
				_serviceDataTimerList.Add(readConfigData.Timer);
				RunCommands(readConfigData);
			}
		}
	}
}

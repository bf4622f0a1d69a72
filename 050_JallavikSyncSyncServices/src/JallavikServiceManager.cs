namespace Jallavik.Sync.SyncServices
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.DataConfiguration;
    using Microsoft.Practices.Unity;
    using System;

	/// <summary>
	/// Base class for managers that run a service.
	/// </summary>
	public abstract class JallavikServiceManager : MarshalByRefObject, IDisposable, IJallavikServiceManager
	{
		// default config
		protected JallavikService _readService;
		public ActionService.RunProcess _funcToEx;
		protected abstract void RunCommands(object stateInfo);
	    public static IUnityContainer _ewsContainer;
	    public static ISiteDBCommonData _siteDbCommonData;


		public JallavikServiceManager(IUnityContainer ewsContainer)
		{
			_ewsContainer = ewsContainer;
			if (_siteDbCommonData == null)
			{
				_siteDbCommonData = SiteDBCommonData.GetInstance();
			}
		}
        
		public void Dispose()
		{
			_readService = null;
		}

		public virtual void StopService()
		{
		}

		public virtual void StartService()
		{
		}

		/// <summary>
		/// Compare the current service to the config data information.
		/// </summary>
		/// <param name="configData">Config data that will be used as whether or not to proceed.</param>
		/// <returns>True or False as to whethe rthe configData is for this service and connection.</returns>
		protected bool GetCurrentService(ServiceSpecificConfigData configData)
		{
			if(configData.ClassName == _readService.ConfigurationData.GetType().ToString())
			{
				return true;
			}
			return false;
		}

		protected ActionService.RunProcess Runnable
		{
			set
			{
				_funcToEx = value;				
			}
		}
	}
}

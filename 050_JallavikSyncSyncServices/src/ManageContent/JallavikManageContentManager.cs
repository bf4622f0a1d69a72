/*
 * Sets up a polling manager that hands each timer tick to a ManageContentService. The constructor
 * registers a ManageContentData settings object and the service type in the Unity container. It
 * attaches a transparent-proxy interceptor and then resolves the service into _readService.
 * GetContentNeedWork delegates each tick to that service and resumes polling afterward. ComUtils
 * releases COM objects, and ManageContentData holds the required Services and ServerCount settings
 * on top of the base poll settings.
 */
using System;
using System.Configuration;
using System.Web.Services;
using System.Web.Services.Protocols;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.FileSync.Framework.Subscriber.NetFxClient;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;
using System.Runtime.InteropServices;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

namespace Jallavik.Sync.SyncServices.ManageContent
{
	public class ComUtils
	{
		/// <summary>
		/// Release the COM Object so that the memory is freed. This should be called for every 
		/// COM Object that has been created.
		/// </summary>
		public static void ReleaseObject(object obj)
		{
			try
			{
				// FinalReleaseComObject throws when obj is not a COM object; every exception here
				// is swallowed, so callers can pass any object without a guard.
				Marshal.FinalReleaseComObject(obj);
			}
			catch
			{
				// no use logging the error.
			}
		}
	}
	public class ManageContentData : JallavikServicePollData
	{
		private const string servicesProperty = "Services";
		public ManageContentData()
			: base("ManageContentService", typeof(ManageContentData))
		{
		}
		public ManageContentData(string name)
			: base(name, typeof(ManageContentData))
		{
		}
		private const string serverCountProperty = "ServerCount";
		[ConfigurationProperty(servicesProperty, IsRequired = true)]
		public string Services
		{
			get
			{
				return (string)this[servicesProperty];
			}
			set
			{
				this[servicesProperty] = value;
			}
		}
		[ConfigurationProperty(serverCountProperty, IsRequired = true)]
		public int ServerCount
		{
			get
			{
				return (int)this[serverCountProperty];
			}
			set
			{
				this[serverCountProperty] = value;
			}
		}
	}
	[Tag("Logger")]
	[Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection.ExceptionCallHandler("Log Policy")]
	public class ManageContentManager : JallavikServicePollManager
	{
		public ManageContentManager(Microsoft.Practices.Unity.IUnityContainer ewsContainer) :
		base(ewsContainer)
		{
			Runnable = GetContentNeedWork;
			// Defaults are enabled, a 30 interval, Services "Publish" and ServerCount 2. The same
			// instance is registered in the container and passed to the service constructor, so
			// both see one shared object.
			ManageContentData manageContentData = new ManageContentData()
			{
				Enabled = true,
				Interval = 30,
				Services = "Publish",
				ServerCount = 2
			};
			JallavikServiceManager._ewsContainer.RegisterInstance<ManageContentData>(manageContentData);
			JallavikServiceManager._ewsContainer.RegisterType<IJallavikService, ManageContentService>("ManageContent",
				new Microsoft.Practices.Unity.InjectionConstructor(JallavikServiceManager._ewsContainer, manageContentData));
			// CM-18620: Have to do this before resolve in order to not break the backfill sync setup flow.
			JallavikServiceManager._ewsContainer.Configure<Interception>()
										  .SetInterceptorFor<ManageContentService>("ManageContent",
																				   new TransparentProxyInterceptor());
			// This must follow the RegisterType and interception setup above, since resolving
			// builds the service from that registration; the result is cast to the concrete
			// ManageContentService.
			_readService = (ManageContentService)ewsContainer.Resolve<IJallavikService>("ManageContent");
		}
		public ManageContentService Service
		{
			get
			{
				return (ManageContentService)_readService;
			}
		}
		public void GetContentNeedWork(object stateInfo)
		{
			// The cast sits outside the try, so a stateInfo of any other type throws before the
			// finally block and the timer is not resumed in that case.
			ServiceSpecificConfigData confData = (ServiceSpecificConfigData)stateInfo;
			try
			{
				if ((_readService != null) && (confData.Enabled == true))
				{
					Service.GetContentNeedWork(confData);
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				if (confData.Timer != null)
				{
					// This runs in finally so polling resumes whether the service call succeeds or
					// throws; a null Timer means there is nothing to resume.
					confData.Timer.ContinuePolling();
				}
			}
		}
	}
}

namespace Jallavik.Sync.SyncServices
{
    using Jallavik.FileSync.Common;
    using System;
    using Microsoft.Practices.Unity;    // was Microsoft.Practices.ObjectBuilder

	/// <summary>
	/// Base class for a service configured by its service data.
	/// </summary>
	public abstract class JallavikService : MarshalByRefObject, IJallavikService
	{
	    protected JallavikServiceData _serviceData;
	    public static IUnityContainer _ewsContainer;
	    public static ISiteDBCommonData _siteDbCommonData;

		/// <summary>
		/// Default collection and connection settings
		/// </summary>
		public JallavikServiceData ConfigurationData
		{
			get
			{
				return _serviceData;
			}
		}

		public JallavikServiceData GetConfiguration()
		{
			return _serviceData;

		}

		public JallavikService(IUnityContainer ewsContainer, JallavikServiceData serviceData)
		{
			try
			{
				_ewsContainer = ewsContainer;
				_serviceData = serviceData;
				if (_siteDbCommonData == null)
				{
					_siteDbCommonData = SiteDBCommonData.GetInstance();
				}
			}
			catch(Exception ex)
			{
				ConsoleWriter.WriteLine(ex, new object[] { serviceData });
			}
		}
	}
}

namespace Jallavik.FileSync.Common
{
	using System.Configuration;

	/// <summary>a class that provides access to settings required in Legacy Sync</summary>
	public class LegacySyncConfig
	{
		#region Constants and Fields

		/// <summary>connection string key for the CMS DB</summary>
		public const string ConnectionStringKey = "Jallavik.DbConnection";

		/// <summary>if true, forces Legacy Sync system to perform an initial sync even after the initialization</summary>
		private const string ForceReInitKey = "ek_ForceReInit";

		private static string _connectionString;
		private static bool? _enableForceInitialSync;

		#endregion Constants and Fields

		#region Public Properties

		/// <summary>Gets the connection string.</summary>
		public static string ConnectionString
		{
			get
			{
				// An empty cached value is read again from configuration on each access; a missing
				// key throws NullReferenceException.
				if (string.IsNullOrEmpty(_connectionString))
				{
					_connectionString = ConfigurationManager.ConnectionStrings[ConnectionStringKey].ConnectionString;
				}

				return _connectionString;
			}
		}

		/// <summary>force an initial sync on each profile, even if it was ran before.</summary>
		public static bool EnableForceInitialSync
		{
			get
			{
				// The setting is read once per process; later configuration changes are not seen.
				if (!_enableForceInitialSync.HasValue)
				{
					// A missing or non-boolean setting counts as false.
					if (!bool.TryParse(ConfigurationManager.AppSettings[ForceReInitKey], out bool enableForceInitialSync))
					{
						enableForceInitialSync = false;
					}

					_enableForceInitialSync = enableForceInitialSync;
				}

				return _enableForceInitialSync.Value;
			}
		}

		#endregion
	}
}

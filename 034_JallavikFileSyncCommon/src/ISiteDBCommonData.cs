/*
 * Declares a source of site-database details: it can be set up, refreshed from server data,
 * queried for ID dictionaries or per-ID text, and exposes the site database configuration list.
 */
#pragma warning disable 1591

namespace Jallavik.FileSync.Common
{
	using Microsoft.Practices.EnterpriseLibrary.Data;
	using System.CodeDom.Compiler;
	using System.ComponentModel.DataAnnotations;
	using System.Data.Common;
	using System.Xml.Serialization;
	using System.Collections.Generic;
	using System.Messaging;
	using System.Security;

	public interface ISiteDBCommonData
	{
		Dictionary<string, string> GetAllIDsForDB();
		Dictionary<string, string> GetDatabaseIDs();
		string GetDatabaseInfo (string ID);
		void Initialize();
		/// <summary>
		/// Read-only here, whereas SiteDatabases below has the same type and also a setter.
		/// </summary>
		Jallavik.FileSync.Common.DataConfiguration.SiteDbConfigurationList SiteDbConfigList { get; }
		void UpdateServerData();
		Jallavik.FileSync.Common.DataConfiguration.SiteDbConfigurationList SiteDatabases { get; set; }
	}
}


#pragma warning restore 1591

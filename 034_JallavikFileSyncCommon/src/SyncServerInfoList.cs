/*
 * Keeps an in-memory list of server entries read from the "ServerInfo85" XML file, which each Load
 * overload parses into SyncServerInfo objects. The constructors first run a file migration and
 * then a cleaner, unless told not to, and record the migration result in static state. Each Load
 * reads the file under one process-wide lock and selects rows either by database connection, by
 * connection plus remote connection, or not at all. It replaces the list contents, then passes the
 * list and the site configuration entries to ServerInfoFileUpdater. Saving goes to
 * SyncServerInfoListPersister, and ContainsInfo tests for an entry with matching identity fields.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml.Linq;
using Jallavik.ASM.AssetConfig.Utilities;
namespace Jallavik.FileSync.Common
{
	[Serializable]
	[CollectionDataContract]
	public class SyncServerInfoList : List<SyncServerInfo>
	{
		/// <summary>
		/// Static, so every instance shares this one lock and Loads from different lists in the
		/// same process never read the file at the same time.
		/// </summary>
		[NonSerialized]
		private static readonly object syncServerLock = new object();

		/// <summary>
		/// Starts true, so the parameterless constructor always migrates and cleans.
		/// </summary>
		private bool _doMigrationAndCleanUp = true;

		private bool _migratorAndCleanUpCalled;

		/// <summary>
		/// Static and written by every constructor that migrates, so it holds the result of the
		/// most recent migration by any instance; it stays Unknown until one runs.
		/// </summary>
		private static ServerInfoFile80To85Migrator.ExecutionStatus _lastMigrationExecutionStatus = ServerInfoFile80To85Migrator.ExecutionStatus.Unknown;

		public static ServerInfoFile80To85Migrator.ExecutionStatus LastMigrationExecutionStatus
		{
			get
			{
				return _lastMigrationExecutionStatus;
			}
		}

		public SyncServerInfoList()
		{
			Initialize();
		}

		/// <summary>
		/// The migrator runs before the cleaner, so the cleaner sees the file after migration; the
		/// flag is set only on this branch.
		/// </summary>
		private void Initialize()
		{
			if (_doMigrationAndCleanUp)
			{
				_lastMigrationExecutionStatus = ServerInfoFile80To85Migrator.Migrate();
				_migratorAndCleanUpCalled = true;
				ServerInfoFileCleaner.Clean();
			}
		}

		/// <summary>
		/// Passing false skips both the migrator and the cleaner, leaving MigratorAndCleanUpCalled
		/// false and the static status unchanged.
		/// </summary>
		public SyncServerInfoList(bool doMigrationAndCleanUp)
		{
			_doMigrationAndCleanUp = doMigrationAndCleanUp;
			Initialize();
		}

		public bool MigratorAndCleanUpCalled
		{
			get
			{
				return _migratorAndCleanUpCalled;
			}
		}

		/// <summary>
		/// Keeps only rows whose ConnectionInfo has the same "initial catalog" (or "database")
		/// value and the same "server" value as connectionInfo, so entries for other databases in
		/// the same file are dropped.
		/// </summary>
		public void Load(string sitePath, string connectionInfo, List<SiteConfigurationData> siteConfigEntries)
		{
			DebugWriter.WriteLine("serverinfo", $"Loading based on sitePath={sitePath} and connectionInfo={ConnStringParser.GetSecureString(connectionInfo)}", 2);
			XDocument xDocument = null;
			// The file path is built from sitePath and "ServerInfo85"; when no file exists, the
			// list keeps its current contents and the updater is not called.
			string filePath = SyncStatusInfoList.MakeFilepath(sitePath, "ServerInfo85");
			if (File.Exists(filePath))
			{
				lock (syncServerLock)
				{
					// The result of TryOpenRead is not checked; the File.Open below still fails if
					// the file cannot be opened.
					FileUtils.TryOpenRead(filePath);
					// FileShare.Write lets another writer keep the file open while it is read.
					using (FileStream fileStream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Write))
					{
						StreamReader streamReader = new StreamReader(fileStream);
						xDocument = XDocument.Load(streamReader);
						if (xDocument != null)
						{
							// The attributes IsSyncRunning, ServerNumber, MaxId, IsMultisiteStaged
							// and AmIUpdated and the elements ServerId, ServerUrl, ConnectionInfo,
							// SitePath and SiteAddress are read directly, so a row lacking one
							// throws; RemoteSiteAddress and RemoteConnectionInfo fall back to ""
							// when missing.
							IEnumerable<SyncServerInfo> collection = from xElem in (from p in xDocument.Descendants("SyncServerInfo")
							where ConnStringParser.GetValue(p, "ConnectionInfo", "initial catalog", "database") == ConnStringParser.GetValue(connectionInfo, "initial catalog", "database") && ConnStringParser.GetValue(p, "ConnectionInfo", "server") == ConnStringParser.GetValue(connectionInfo, "server")
							select p)
							select new SyncServerInfo
							{
								IsSyncRunning = bool.Parse(xElem.Attribute("IsSyncRunning").Value),
								ServerId = xElem.Element("ServerId").Value,
								ServerUrl = xElem.Element("ServerUrl").Value,
								RemoteServerUrl = XElementParser.GetStringElementValue(xElem, "RemoteServerUrl"),
								Migrated = XElementParser.GetBoolAttributeValue(xElem, "Migrated"),
								ServerNumber = int.Parse(xElem.Attribute("ServerNumber").Value),
								MaxId = int.Parse(xElem.Attribute("MaxId").Value),
								IsMultisiteStaged = bool.Parse(xElem.Attribute("IsMultisiteStaged").Value),
								ConnectionInfo = xElem.Element("ConnectionInfo").Value,
								SitePath = xElem.Element("SitePath").Value,
								AmIUpdated = bool.Parse(xElem.Attribute("AmIUpdated").Value),
								SiteAddress = xElem.Element("SiteAddress").Value,
								RemoteServerName = XElementParser.GetStringElementValue(xElem, "RemoteServerName"),
								RelationshipToken = XElementParser.GetGuidElementValue(xElem, "RelationshipToken"),
								RemoteSiteAddress = ((xElem.Element("RemoteSiteAddress") != null) ? ((xElem.Element("RemoteSiteAddress").Value != null) ? xElem.Element("RemoteSiteAddress").Value : "") : ""),
								RemoteConnectionInfo = ((xElem.Element("RemoteConnectionInfo") != null) ? ((xElem.Element("RemoteConnectionInfo").Value != null) ? xElem.Element("RemoteConnectionInfo").Value : "") : "")
							};
							// The query is lazy, so parsing happens inside AddRange after Clear; a
							// bad row therefore leaves the list empty or holding only the rows
							// read before it.
							Clear();
							AddRange(collection);
						}
						streamReader.Close();
					}
					// Runs inside the lock and after the list is replaced, so the updater sees the
					// freshly loaded entries.
					ServerInfoFileUpdater.UpdateServerInfoFromSiteDbConfig(this, siteConfigEntries);
				}
			}
		}

		/// <summary>
		/// Same read as the overload above, with a second filter on the remote side: a row with an
		/// empty or missing RemoteConnectionInfo always passes, and any other row must match
		/// remoteConnectionInfo on catalog/database and server. For example, with
		/// remoteConnectionInfo naming server R, a row whose remote server is S is dropped, while a
		/// row with no remote connection is kept.
		/// </summary>
		public void Load(string sitePath, string connectionInfo, string remoteConnectionInfo, List<SiteConfigurationData> siteConfigEntries = null)
		{
			DebugWriter.WriteLine("serverinfo", string.Format("Loading based on sitePath={0}, connectionInfo={1} and remoteConnectionInfo={2}", sitePath, ConnStringParser.GetSecureString(connectionInfo), ConnStringParser.GetSecureString(remoteConnectionInfo)), 2);
			XDocument xDocument = null;
			string filePath = SyncStatusInfoList.MakeFilepath(sitePath, "ServerInfo85");
			if (File.Exists(filePath))
			{
				lock (syncServerLock)
				{
					FileUtils.TryOpenRead(filePath);
					using (FileStream fileStream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Write))
					{
						StreamReader streamReader = new StreamReader(fileStream);
						xDocument = XDocument.Load(streamReader);
						if (xDocument != null)
						{
							// Each selected element is turned into an entry by
							// SyncServerInfo.CreateInstance rather than by the inline field
							// mapping used in the other overloads.
							IEnumerable<SyncServerInfo> collection = from p in (from xElem in (from p in xDocument.Descendants("SyncServerInfo")
							where ConnStringParser.GetValue(p, "ConnectionInfo", "initial catalog", "database") == ConnStringParser.GetValue(connectionInfo, "initial catalog", "database") && ConnStringParser.GetValue(p, "ConnectionInfo", "server") == ConnStringParser.GetValue(connectionInfo, "server")
							select p)
							where (xElem.Element("RemoteConnectionInfo")?.Value ?? "") == "" || (ConnStringParser.GetValue(xElem, "RemoteConnectionInfo", "initial catalog", "database") == ConnStringParser.GetValue(remoteConnectionInfo, "initial catalog", "database") && ConnStringParser.GetValue(xElem, "RemoteConnectionInfo", "server") == ConnStringParser.GetValue(remoteConnectionInfo, "server"))
							select xElem)
							select SyncServerInfo.CreateInstance(p);
							Clear();
							AddRange(collection);
						}
						streamReader.Close();
					}
					// siteConfigEntries defaults to null here, and the updater is called with it
					// either way.
					ServerInfoFileUpdater.UpdateServerInfoFromSiteDbConfig(this, siteConfigEntries);
				}
			}
		}

		/// <summary>
		/// Applies no connection filter: every SyncServerInfo element in the site's file becomes an
		/// entry, with the same required and optional fields as the first overload.
		/// </summary>
		public void Load(string sitePath, List<SiteConfigurationData> siteConfigEntries)
		{
			DebugWriter.WriteLine("serverinfo", $"Loading based on sitePath={sitePath}", 2);
			XDocument xDocument = null;
			string filePath = SyncStatusInfoList.MakeFilepath(sitePath, "ServerInfo85");
			if (File.Exists(filePath))
			{
				lock (syncServerLock)
				{
					FileUtils.TryOpenRead(filePath);
					using (FileStream fileStream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Write))
					{
						StreamReader streamReader = new StreamReader(fileStream);
						xDocument = XDocument.Load(streamReader);
						if (xDocument != null)
						{
							IEnumerable<SyncServerInfo> collection = from xElem in xDocument.Descendants("SyncServerInfo")
							select new SyncServerInfo
							{
								IsSyncRunning = bool.Parse(xElem.Attribute("IsSyncRunning").Value),
								ServerId = xElem.Element("ServerId").Value,
								ServerUrl = xElem.Element("ServerUrl").Value,
								Migrated = XElementParser.GetBoolAttributeValue(xElem, "Migrated"),
								RemoteServerUrl = XElementParser.GetStringElementValue(xElem, "RemoteServerUrl"),
								RemoteServerName = XElementParser.GetStringElementValue(xElem, "RemoteServerName"),
								RelationshipToken = XElementParser.GetGuidElementValue(xElem, "RelationshipToken"),
								ServerNumber = int.Parse(xElem.Attribute("ServerNumber").Value),
								MaxId = int.Parse(xElem.Attribute("MaxId").Value),
								IsMultisiteStaged = bool.Parse(xElem.Attribute("IsMultisiteStaged").Value),
								ConnectionInfo = xElem.Element("ConnectionInfo").Value,
								SitePath = xElem.Element("SitePath").Value,
								AmIUpdated = bool.Parse(xElem.Attribute("AmIUpdated").Value),
								SiteAddress = xElem.Element("SiteAddress").Value,
								RemoteSiteAddress = ((xElem.Element("RemoteSiteAddress") != null) ? ((xElem.Element("RemoteSiteAddress").Value != null) ? xElem.Element("RemoteSiteAddress").Value : "") : ""),
								RemoteConnectionInfo = ((xElem.Element("RemoteConnectionInfo") != null) ? ((xElem.Element("RemoteConnectionInfo").Value != null) ? xElem.Element("RemoteConnectionInfo").Value : "") : "")
							};
							Clear();
							AddRange(collection);
						}
						streamReader.Close();
					}
					ServerInfoFileUpdater.UpdateServerInfoFromSiteDbConfig(this, siteConfigEntries);
				}
			}
		}

		/// <summary>
		/// Builds the path from sitePath and reads every row, with the same field mapping and the
		/// same replace-then-update sequence as the overload above.
		/// </summary>
		public void Load(string sitePath, bool loadInvalid, List<SiteConfigurationData> siteConfigEntries)
		{
			DebugWriter.WriteLine("serverinfo", $"Loading based on sitePath={sitePath} and loadInvalid={loadInvalid}", 2);
			XDocument xDocument = null;
			string filePath = SyncStatusInfoList.MakeFilepath(sitePath, "ServerInfo85");
			if (File.Exists(filePath))
			{
				lock (syncServerLock)
				{
					FileUtils.TryOpenRead(filePath);
					using (FileStream fileStream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Write))
					{
						StreamReader streamReader = new StreamReader(fileStream);
						xDocument = XDocument.Load(streamReader);
						if (xDocument != null)
						{
							IEnumerable<SyncServerInfo> collection = from xElem in xDocument.Descendants("SyncServerInfo")
							select new SyncServerInfo
							{
								IsSyncRunning = bool.Parse(xElem.Attribute("IsSyncRunning").Value),
								ServerId = xElem.Element("ServerId").Value,
								ServerUrl = xElem.Element("ServerUrl").Value,
								RemoteServerUrl = XElementParser.GetStringElementValue(xElem, "RemoteServerUrl"),
								Migrated = XElementParser.GetBoolAttributeValue(xElem, "Migrated"),
								RemoteServerName = XElementParser.GetStringElementValue(xElem, "RemoteServerName"),
								RelationshipToken = XElementParser.GetGuidElementValue(xElem, "RelationshipToken"),
								ServerNumber = int.Parse(xElem.Attribute("ServerNumber").Value),
								MaxId = int.Parse(xElem.Attribute("MaxId").Value),
								IsMultisiteStaged = bool.Parse(xElem.Attribute("IsMultisiteStaged").Value),
								ConnectionInfo = xElem.Element("ConnectionInfo").Value,
								SitePath = xElem.Element("SitePath").Value,
								AmIUpdated = bool.Parse(xElem.Attribute("AmIUpdated").Value),
								SiteAddress = xElem.Element("SiteAddress").Value,
								RemoteSiteAddress = ((xElem.Element("RemoteSiteAddress") != null) ? ((xElem.Element("RemoteSiteAddress").Value != null) ? xElem.Element("RemoteSiteAddress").Value : "") : ""),
								RemoteConnectionInfo = ((xElem.Element("RemoteConnectionInfo") != null) ? ((xElem.Element("RemoteConnectionInfo").Value != null) ? xElem.Element("RemoteConnectionInfo").Value : "") : "")
							};
							Clear();
							AddRange(collection);
						}
						streamReader.Close();
					}
					ServerInfoFileUpdater.UpdateServerInfoFromSiteDbConfig(this, siteConfigEntries);
				}
			}
		}

		/// <summary>
		/// Loads every row of the file at filePath as it is, without the site configuration.
		/// </summary>
		public void Load(string filePath)
		{
			Load(filePath, true, false, null);
		}

		/// <summary>
		/// Loads the file at filePath as it is, without the site configuration.
		/// </summary>
		public void Load(string filePath, bool loadInvalid, bool makeFilePath)
		{
			Load(filePath, loadInvalid, makeFilePath, null);
		}

		/// <summary>
		/// Uses filePath exactly as given, without building it from a site path, and reads every
		/// row; the shorter overloads pass null for siteConfigEntries, which still reaches the
		/// updater.
		/// </summary>
		public void Load(string filePath, bool loadInvalid, bool makeFilePath, List<SiteConfigurationData> siteConfigEntries)
		{
			DebugWriter.WriteLine("serverinfo", $"Loading based on filePath={filePath}, loadInvalid={loadInvalid} and makeFilePath={makeFilePath}", 1);
			XDocument xDocument = null;
			if (File.Exists(filePath))
			{
				lock (syncServerLock)
				{
					FileUtils.TryOpenRead(filePath);
					using (FileStream fileStream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Write))
					{
						StreamReader streamReader = new StreamReader(fileStream);
						xDocument = XDocument.Load(streamReader);
						if (xDocument != null)
						{
							IEnumerable<SyncServerInfo> collection = from xElem in xDocument.Descendants("SyncServerInfo")
							select new SyncServerInfo
							{
								IsSyncRunning = bool.Parse(xElem.Attribute("IsSyncRunning").Value),
								ServerId = xElem.Element("ServerId").Value,
								ServerUrl = xElem.Element("ServerUrl").Value,
								RemoteServerUrl = XElementParser.GetStringElementValue(xElem, "RemoteServerUrl"),
								Migrated = XElementParser.GetBoolAttributeValue(xElem, "Migrated"),
								RemoteServerName = XElementParser.GetStringElementValue(xElem, "RemoteServerName"),
								RelationshipToken = XElementParser.GetGuidElementValue(xElem, "RelationshipToken"),
								ServerNumber = int.Parse(xElem.Attribute("ServerNumber").Value),
								MaxId = int.Parse(xElem.Attribute("MaxId").Value),
								IsMultisiteStaged = bool.Parse(xElem.Attribute("IsMultisiteStaged").Value),
								ConnectionInfo = xElem.Element("ConnectionInfo").Value,
								SitePath = xElem.Element("SitePath").Value,
								AmIUpdated = bool.Parse(xElem.Attribute("AmIUpdated").Value),
								SiteAddress = xElem.Element("SiteAddress").Value,
								RemoteSiteAddress = ((xElem.Element("RemoteSiteAddress") != null) ? ((xElem.Element("RemoteSiteAddress").Value != null) ? xElem.Element("RemoteSiteAddress").Value : "") : ""),
								RemoteConnectionInfo = ((xElem.Element("RemoteConnectionInfo") != null) ? ((xElem.Element("RemoteConnectionInfo").Value != null) ? xElem.Element("RemoteConnectionInfo").Value : "") : "")
							};
							Clear();
							AddRange(collection);
						}
						streamReader.Close();
					}
					ServerInfoFileUpdater.UpdateServerInfoFromSiteDbConfig(this, siteConfigEntries);
				}
			}
		}

		/// <summary>
		/// Writing is delegated entirely to SyncServerInfoListPersister, given the site path and
		/// this list.
		/// </summary>
		public void Save(string sitePath)
		{
			SyncServerInfoListPersister.Save(sitePath, this);
		}

		/// <summary>
		/// Passes the file path and saveInvalid through to the persister together with this list.
		/// </summary>
		public void Save(string filePath, bool saveInvalid)
		{
			SyncServerInfoListPersister.Save(filePath, saveInvalid, this);
		}

		/// <summary>
		/// Two entries count as the same when ConnectionInfo and RemoteConnectionInfo are equal by
		/// ConnStringHelper.AreEqual and IsMultisiteStaged, MaxId, RemoteSiteAddress, ServerId,
		/// ServerNumber, SiteAddress and SitePath are equal by ==. IsSyncRunning, ServerUrl,
		/// AmIUpdated, Migrated, RemoteServerUrl, RemoteServerName and RelationshipToken are
		/// ignored, so entries differing only in those still match.
		/// </summary>
		public bool ContainsInfo(SyncServerInfo info)
		{
			return (from p in this
				where ConnStringHelper.AreEqual(p.ConnectionInfo, info.ConnectionInfo) && p.IsMultisiteStaged == info.IsMultisiteStaged && p.MaxId == info.MaxId && ConnStringHelper.AreEqual(p.RemoteConnectionInfo, info.RemoteConnectionInfo) && p.RemoteSiteAddress == info.RemoteSiteAddress && p.ServerId == info.ServerId && p.ServerNumber == info.ServerNumber && p.SiteAddress == info.SiteAddress && p.SitePath == info.SitePath
				select p).FirstOrDefault() != null;
		}
	}
}

/*
 * Keeps per-site and per-asset-library FileHashState objects in memory, loads them from binary
 * files named after a hash of each path, saves them back, and resolves any file name to the state
 * it belongs to. Initialize fills two pairs of lookups from SiteInfo: one maps the lowercased path
 * to its hash, the other maps that hash to the state. GetState finds the longest site or asset
 * library path contained in a file name, follows it to a state, and caches the result per file
 * name. Each lookup has its own lock object. SiteInfo must be set before Initialize or GetState
 * can load anything.
 */
namespace Jallavik.FileSync.Common
{
    #region Namespace Linking

	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	
	using Jallavik.FileSync.Common.DataConfiguration;
	using Jallavik.Sync.Framework;

	#endregion                              // Namespace Linking

	public static class PersistentFileHashStorage
    {
		#region Member Fields

		/// <summary>
		/// Set only after a load that had at least one site, so while it is false every Initialize
		/// call tries a full load.
		/// </summary>
		private static bool _initialized = false;
		/// <summary>
		/// Guards Save against being entered again while a save is running; it is reset in Save's
		/// finally block.
		/// </summary>
		private static bool _savingState = false;
		/// <summary>
		/// Number of sites in SiteInfo at the last completed load. The value -1 means no load has
		/// happened yet, and it can never equal a non-empty SiteInfo.Count.
		/// </summary>
		private static int _loadedSiteCount = -1;
		private static object _initializeLock = new object();

		/// <summary>
		/// Maps a site path hash to the state loaded from
		/// "&lt;hash&gt;.Site.FileHashState.critical". Its lock also guards the quick check at the
		/// start of Initialize.
		/// </summary>
		private static Dictionary<string, FileHashState> _stateBySitePathHashLookUp = new Dictionary<string, FileHashState>();
		private static object _stateBySitePathHashLookUpSyncLock = new object();
		/// <summary>
		/// Keys are lowercased site physical paths, which GetState matches as substrings of a
		/// lowercased file name. Values are keys into _stateBySitePathHashLookUp.
		/// </summary>
		private static Dictionary<string, string> _sitePathHashBySitePathLookUp = new Dictionary<string, string>();
		private static object _sitePathHashBySitePathLookUpSyncLock = new object();

		/// <summary>
		/// Maps an asset library path hash to the state loaded from
		/// "&lt;hash&gt;.SiteAssetLib.FileHashState.critical". Sites that share an asset library
		/// share one entry.
		/// </summary>
		private static Dictionary<string, FileHashState> _stateBySiteAssetLibraryHashLookUp = new Dictionary<string, FileHashState>();
		private static object _stateBySiteAssetLibraryHashLookUpSyncLock = new object();
		/// <summary>
		/// Keys are lowercased asset library paths and values are keys into
		/// _stateBySiteAssetLibraryHashLookUp. GetState only searches them when no site path
		/// matches.
		/// </summary>
		private static Dictionary<string, string> _siteAssetLibraryHashBySiteAssetLibraryPathLookUp = new Dictionary<string, string>();
		private static object _siteAssetLibraryHashBySiteAssetLibraryPathLookUpSyncLock = new object();

		/// <summary>
		/// Per-file cache keyed by the lowercased file name. Values are either the same objects
		/// held in the two state lookups or standalone empty states made for files that match no
		/// known path.
		/// </summary>
		private static Dictionary<string, FileHashState> _stateByFileNameLookUp = new Dictionary<string, FileHashState>();
		private static object _stateByFileNameLookUpSyncLock = new object();

		#endregion					            // Member Fields

		#region Properties

		/// <summary>
		/// Sites to load. Changing the number of entries makes the next Initialize call reload
		/// everything.
		/// </summary>
		public static List<SiteInformation> SiteInfo { get; set; }

		#endregion                              // Properties

        #region Constructor

        /// <summary>
        /// SiteInfo is still null when this runs, so this call can only log the disabled-mode
        /// warning or do nothing. The real load happens on a later Initialize or GetState call.
        /// </summary>
        static PersistentFileHashStorage()
        {
            Initialize();
        }

        #endregion                              // Constructor

        public static void Initialize()
        {
            try
            {
                // When both switches are off, nothing is loaded and _initialized stays false.
                // GetState then finds no paths and hands out empty states for every file.
                if (CommonConfig.EnableFileSyncHashMode() == false && CommonConfig.EnableSiteFileHashIndexingAtStartup() == false)
                {
                    DebugWriter.WriteLine(WriterCategories.Join("warning", 
						"filesync"), 
						"File hash state is not loaded from cache files as hash mode is disabled at all levels. This significantly reduces memory usage of the EWS.");
                    return;
                }
                
				// On repeat calls, nothing is reloaded while SiteInfo.Count equals the site count
				// of the last load. Adding or removing a site changes the count and forces a
				// full reload through LoadStateFromFile.
				if (_initialized == true)
                {
					// Validate that we have all of the sites loaded.

					lock (_stateBySitePathHashLookUpSyncLock)
					{
						// Example: a load with 3 sites sets _loadedSiteCount to 3. A later call
						// with 3 sites returns here. A call with 4 sites falls through and reloads
						// all 4.
						if (SiteInfo != null && SiteInfo.Count > 0 && SiteInfo.Count == _loadedSiteCount)
						{
							return;
						}
					}
                }

				lock (_initializeLock)
				{
					// With a null or empty SiteInfo nothing is loaded or cleared, so any earlier
					// state stays in memory and _initialized is unchanged.
					if (SiteInfo != null && SiteInfo.Count > 0)
					{
						LoadStateFromFile();

						// The count is recorded even if some sites failed inside
						// LoadStateFromFile, because those failures are caught per site.
						_loadedSiteCount = SiteInfo.Count;
						_initialized = true;
					}
				}
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
            }
        }
        
        /// <summary>
        /// Compacts every state. Only the two site-level lookups are written back, and only when a
        /// Compact call reports that something was trimmed. Exceptions are logged, not thrown.
        /// </summary>
        public static void Compact()
        {
			DebugWriter.MarkMethodEntry("filesync");

            try
            {
				CompactStateBySitePathHashLookUp();

				CompactStateBySiteAssetLibraryHashLookUp();

				lock (_stateByFileNameLookUpSyncLock)
				{
					// Entries here that came from the site lookups are the same objects already
					// compacted above. The results for this loop are ignored and nothing is saved
					// for it.
					foreach (KeyValuePair<string, FileHashState> item in _stateByFileNameLookUp)
					{
						if (item.Value != null)
						{
							item.Value.Compact();
						}
					}
				}
			}
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
            }
            finally
            {
				DebugWriter.MarkMethodCompletion("filesync");
            }
        }

		private static void CompactStateBySiteAssetLibraryHashLookUp()
		{
			try
			{
				// Becomes true if any state's Compact returns true. The save happens after the
				// lock is released, and SaveStateBySiteAssetLibraryHashLookUp takes the lock again
				// itself.
				bool trimmed = false;

				lock (_stateBySiteAssetLibraryHashLookUpSyncLock)
				{
					foreach (KeyValuePair<string, FileHashState> item in _stateBySiteAssetLibraryHashLookUp)
					{
						if (item.Value != null)
						{
							trimmed |= item.Value.Compact();
						}
					}
				}

				if (trimmed)
				{
					SaveStateBySiteAssetLibraryHashLookUp();
				}
			}
			catch (Exception e)
			{
				ConsoleWriter.WriteLine(e);
			}
		}

		private static void CompactStateBySitePathHashLookUp()
		{
			try
			{
				// Same pattern as the asset library version: the bool results are OR-ed together,
				// and the file is written only if at least one state trimmed something.
				bool trimmed = false;

				lock (_stateBySitePathHashLookUpSyncLock)
				{
					foreach (KeyValuePair<string, FileHashState> item in _stateBySitePathHashLookUp)
					{
						if (item.Value != null)
						{
							trimmed |= item.Value.Compact();
						}
					}
				}

				if (trimmed)
				{
					SaveStateBySitePathHashLookUp();
				}
			}
			catch (Exception e)
			{
				ConsoleWriter.WriteLine(e);
			}
		}

        /// <summary>
        /// Rebuilds all lookups from SiteInfo. Each site's path and asset library path are hashed,
        /// and the hash, stripped of characters not allowed in file names, becomes both the lookup
        /// key and the prefix of the file the state is read from.
        /// </summary>
        private static void LoadStateFromFile()
        {
			String sitePathHash, assetLibraryHash;
			int i;
			FileHashState fileHashState, myState;
			char[] invalidFileNameChars;

			try
			{
				// Clearing the per-file cache as well makes files resolved against the previous
				// states look themselves up again.
				ClearAllLists();

				invalidFileNameChars = Path.GetInvalidFileNameChars();

				for (i = 0; i < SiteInfo.Count; i++)
				{
					// Each site has its own try block, so a site whose file fails to load is
					// logged and skipped while the remaining sites still load.
					try
					{
					sitePathHash = HashGenerator.GenerateCrc32HashString(new List<string>() { SiteInfo[i].SitePhysicalPath });
					assetLibraryHash = HashGenerator.GenerateCrc32HashString(new List<string>() { SiteInfo[i].AssetLibraryPath });

					foreach (char x in invalidFileNameChars)
					{
						// The hash is used as a file name, so any invalid file-name characters are
						// removed from it before it becomes a key or a file name.
						sitePathHash = sitePathHash.Replace(x.ToString(), "");
						assetLibraryHash = assetLibraryHash.Replace(x.ToString(), "");
					}

					lock (_stateBySitePathHashLookUpSyncLock)
					{
						// The lookups were cleared at the start of this load, so this only fires
						// when an earlier site in this same loop produced the same path hash. That
						// later site is then skipped entirely, including its asset library and
						// path mappings.
						if (_stateBySitePathHashLookUp.ContainsKey(sitePathHash) == true && _stateBySitePathHashLookUp[sitePathHash] != null)
						{
							continue;
						}

						fileHashState = ObjectSerializer.DeSerializeObjectFromBinaryFile<FileHashState>(String.Concat(sitePathHash, ".Site.FileHashState.critical"), false);
						// Every state read from a file is initialized before it is published in a
						// lookup.
						fileHashState.Initialize();
						_stateBySitePathHashLookUp.Add(sitePathHash, fileHashState);
					}

					lock (_stateBySiteAssetLibraryHashLookUpSyncLock)
					{
						// Unlike the site path block above, a matching asset library hash does not
						// skip the site. The existing state is kept and the path mappings below
						// are still written.
						if (_stateBySiteAssetLibraryHashLookUp.ContainsKey(assetLibraryHash) == false || _stateBySiteAssetLibraryHashLookUp[assetLibraryHash] == null)
						{
							myState = ObjectSerializer.DeSerializeObjectFromBinaryFile<FileHashState>(String.Concat(assetLibraryHash, ".SiteAssetLib.FileHashState.critical"), false);
							myState.Initialize();
							_stateBySiteAssetLibraryHashLookUp.Add(assetLibraryHash, myState);
						}
					}

					lock (_sitePathHashBySitePathLookUpSyncLock)
					{
						// The path is lowercased so that GetState's lowercased substring match can
						// find it.
						if (_sitePathHashBySitePathLookUp.ContainsKey(SiteInfo[i].SitePhysicalPath.ToLower()) == true)
						{
							_sitePathHashBySitePathLookUp[SiteInfo[i].SitePhysicalPath.ToLower()] = sitePathHash;
						}
						else
						{
							_sitePathHashBySitePathLookUp.Add(SiteInfo[i].SitePhysicalPath.ToLower(), sitePathHash);
						}
					}

					lock (_siteAssetLibraryHashBySiteAssetLibraryPathLookUpSyncLock)
					{
						if (_siteAssetLibraryHashBySiteAssetLibraryPathLookUp.ContainsKey(SiteInfo[i].AssetLibraryPath.ToLower()) == true)
						{
							_siteAssetLibraryHashBySiteAssetLibraryPathLookUp[SiteInfo[i].AssetLibraryPath.ToLower()] = assetLibraryHash;
						}
						else
						{
							_siteAssetLibraryHashBySiteAssetLibraryPathLookUp.Add(SiteInfo[i].AssetLibraryPath.ToLower(), assetLibraryHash);
						}
					}
					}
					catch (Exception ex)
					{
						ConsoleWriter.WriteLine(ex);
					}
				}
			}
			catch (Exception e)
			{
				ConsoleWriter.WriteLine(e);
			}
		}

		/// <summary>
		/// Each lookup is cleared under its own lock, one at a time, so no two locks are held
		/// together here.
		/// </summary>
		private static void ClearAllLists()
		{
			lock (_stateByFileNameLookUpSyncLock)
			{
				_stateByFileNameLookUp.Clear();
			}

			lock (_stateBySitePathHashLookUpSyncLock)
			{
				_stateBySitePathHashLookUp.Clear();
			}

			lock (_sitePathHashBySitePathLookUpSyncLock)
			{
				_sitePathHashBySitePathLookUp.Clear();
			}

			lock (_stateBySiteAssetLibraryHashLookUpSyncLock)
			{
				_stateBySiteAssetLibraryHashLookUp.Clear();
			}

			lock (_siteAssetLibraryHashBySiteAssetLibraryPathLookUpSyncLock)
			{
				_siteAssetLibraryHashBySiteAssetLibraryPathLookUp.Clear();
			}
		}

		/// <summary>
		/// Writes both site-level lookups, site paths first. A call made while _savingState is set
		/// returns at once without writing.
		/// </summary>
		public static void Save()
        {
			if(_savingState)
			{
				return;
			}
			
			_savingState = true;
						
			try
			{
				SaveStateBySitePathHashLookUp();
				SaveStateBySiteAssetLibraryHashLookUp();
			}
			finally
			{
				_savingState = false;
			}
		}

        /// <summary>
        /// Holds the lookup lock for the whole write, so no state can be added or replaced while
        /// the files are being written. An empty lookup writes no files, which leaves any existing
        /// files untouched.
        /// </summary>
        private static void SaveStateBySiteAssetLibraryHashLookUp()
        {
            try
            {
                lock (_stateBySiteAssetLibraryHashLookUpSyncLock)
                {
                    if (_stateBySiteAssetLibraryHashLookUp != null && _stateBySiteAssetLibraryHashLookUp.Count > 0)
                    {
                        foreach (KeyValuePair<String, FileHashState> entry in _stateBySiteAssetLibraryHashLookUp)
                        {
                            System.Console.WriteLine("{0} rows in FileNameHashMatchingCodeLookUp for site asset lib: {1}",
                                entry.Value.GetFileNameHashMatchingCodeLookUpCount(), entry.Key);

                            System.Console.WriteLine("{0} rows in HashMatchingCodeFileHashLookUp for site asset lib: {1}",
                                entry.Value.GetHashMatchingCodeFileHashLookUpCount(), entry.Key);

                            // The two locks are taken outer
                            // FileNameHashMatchingCodeLookUpSyncLock, inner
                            // HashMatchingCodeFileHashLookUpSyncLock. Taking them in the opposite
                            // order elsewhere could deadlock against this save.
                            lock (entry.Value.FileNameHashMatchingCodeLookUpSyncLock)
                            {
                                lock (entry.Value.HashMatchingCodeFileHashLookUpSyncLock)
                                {
                                    // Each state is written to the same file name
                                    // LoadStateFromFile reads, so the next load picks it up.
                                    ObjectSerializer.SerializeToBinaryFile<FileHashState>(String.Concat(entry.Key, ".SiteAssetLib.FileHashState.critical"), entry.Value, false);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                System.Console.WriteLine(e.ToString());
            }
        }

        /// <summary>
        /// Mirrors the asset library save, but writes each state to
        /// "&lt;hash&gt;.Site.FileHashState.critical". Exceptions are written to the console
        /// instead of being thrown.
        /// </summary>
        private static void SaveStateBySitePathHashLookUp()
        {
            try
            {
                lock (_stateBySitePathHashLookUpSyncLock)
                {
                    if (_stateBySitePathHashLookUp != null && _stateBySitePathHashLookUp.Count > 0)
                    {
                        foreach (KeyValuePair<String, FileHashState> entry in _stateBySitePathHashLookUp)
                        {
                            System.Console.WriteLine("{0} rows in FileNameHashMatchingCodeLookUp for site: {1}",
                                entry.Value.GetFileNameHashMatchingCodeLookUpCount(), entry.Key);

                            System.Console.WriteLine("{0} rows in HashMatchingCodeFileHashLookUp for site: {1}",
                                entry.Value.GetHashMatchingCodeFileHashLookUpCount(), entry.Key);

                            lock (entry.Value.FileNameHashMatchingCodeLookUpSyncLock)
                            {
                                lock (entry.Value.HashMatchingCodeFileHashLookUpSyncLock)
                                {
                                    ObjectSerializer.SerializeToBinaryFile<FileHashState>(String.Concat(entry.Key, ".Site.FileHashState.critical"), entry.Value, false);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                System.Console.WriteLine(e.ToString());
            }
        }

        /// <summary>
        /// Adds or replaces the entry for the lowercased name, so a later GetState call for the
        /// same file in any letter case returns this state.
        /// </summary>
        private static void AddToStateByFileNameLookUp(String fileName, FileHashState state)
        {
            lock (_stateByFileNameLookUpSyncLock)
            {
                if (_stateByFileNameLookUp.ContainsKey(fileName.ToLower()))
                    _stateByFileNameLookUp[fileName.ToLower()] = state;
                else
                    _stateByFileNameLookUp.Add(fileName.ToLower(), state);
            }
        }

        /// <summary>
        /// Never returns null. It returns the cached state, the state of the matching site, or the
        /// state of the matching asset library. In every other case it returns a freshly
        /// initialized empty state, which is cached unless the file is a temp file.
        /// </summary>
        public static FileHashState GetState(String fileName)
        {
            FileHashState returnValue;
            String sitePath, assetLibraryPath, hashedSiteAssetLibPath, hashedSitePath;

            // Calling Initialize here costs little when the site count is unchanged, and it picks
            // up newly added sites before the lookup runs.
            Initialize();

            lock (_stateByFileNameLookUpSyncLock)
            {
                // If FileHashState for this file is already cached then just return that.
                // Most of the times this should be true.

                if (_stateByFileNameLookUp.ContainsKey(fileName.ToLower()))
                    return _stateByFileNameLookUp[fileName.ToLower()];
            }

            // If the file name is a temporary file path then no point in specifying a FileHashState.

            returnValue = null;
            // Temp files get a new empty state on every call and are never cached.
            if (fileName.ToLower().IndexOf(TempFileHelper.TempFilePath.ToLower()) > -1)
            {
                // File name is some other temporary location.

                DebugWriter.WriteLine(WriterCategories.Join("warning",
					"filesync"),
					String.Format("Attempt to retrieve FileHashState for temp file: {0}.", fileName));

                returnValue = new FileHashState();
                returnValue.Initialize();
                return returnValue;
            }

            // We have never examined this file before. We need to properly determine the
            // SitePath and AssetLibraryPath for this file and then construct some hash of these.
            // We will then retrieve the FileHashState from the appropriate lookup table and cache it in the _stateByFileNameLookUp table

            sitePath = null;
            lock (_sitePathHashBySitePathLookUpSyncLock)
            {
                // Picks the longest stored path that occurs anywhere in the lowercased file name.
                // Example: with keys "c:\sites\a" and "c:\sites\a\sub", the file
                // "C:\Sites\A\Sub\x.txt" contains both, and "c:\sites\a\sub" wins.
                sitePath = _sitePathHashBySitePathLookUp.Keys
                    .Where(p => fileName.ToLower().IndexOf(p) > -1)
                    .OrderByDescending(p => p.Length)
                    .FirstOrDefault();
            }

            // Check if SitePath could be found, if not then its probably a site asset.

            if (String.IsNullOrEmpty(sitePath)) // It may be a site asset file. Compute AssetLibraryPath to see.
            {
                // Check if the AssetLibraryPath of this file matches merged directory path of site asset library content.
                assetLibraryPath = null;
                lock (_siteAssetLibraryHashBySiteAssetLibraryPathLookUpSyncLock)
                {
                    // Same longest-substring match as for site paths, used only when no site path
                    // matched.
                    assetLibraryPath = _siteAssetLibraryHashBySiteAssetLibraryPathLookUp.Keys
                        .Where(p => fileName.ToLower().IndexOf(p) > -1)
                        .OrderByDescending(p => p.Length)
                        .FirstOrDefault();
                }

                if (String.IsNullOrEmpty(assetLibraryPath))
                {
                    // Seems like this file is from another place. We will create an empty FileHashState for this and cache it in the _stateByFileNameLookUp table.

                    if (File.Exists(fileName) == true)
                    {
                        DebugWriter.WriteLine(WriterCategories.Join("warning",
							"filesync"),
							String.Format("SitePath and AssetLibraryPath NOT found for file: '{0}'. This can happen normally for a file without an extension, and is handled properly elsewhere.", fileName));
                    }

                    // This empty state is cached, so every later call for this file returns the
                    // same object without searching again.
                    returnValue = new FileHashState();
                    returnValue.Initialize();
                    AddToStateByFileNameLookUp(fileName, returnValue);
                    return returnValue;
                }

                // Found the asset library this file belongs to; look up its hash.

                hashedSiteAssetLibPath = null;
                lock (_siteAssetLibraryHashBySiteAssetLibraryPathLookUpSyncLock)
                {
                    // assetLibraryPath is already a lowercased key taken from this lookup, so this
                    // normally finds its hash. It can still miss if a reload clears the lookup
                    // between the two locks.
                    if (_siteAssetLibraryHashBySiteAssetLibraryPathLookUp.ContainsKey(assetLibraryPath.ToLower()) == true)
                        hashedSiteAssetLibPath = _siteAssetLibraryHashBySiteAssetLibraryPathLookUp[assetLibraryPath.ToLower()];
                }

                if (String.IsNullOrEmpty(hashedSiteAssetLibPath))
                {
                    // Seems like this file is does not belong to a valid SiteAssetLibraryPath. We will create an empty FileHashState for this and cache it in the _stateByFileNameLookUp table.

                    DebugWriter.WriteLine(WriterCategories.Join("warning",
						"filesync"),
						String.Format("HashedSiteAssetLibPath EMPTY for file: {0}, AssetLibraryPath: {1}", fileName, assetLibraryPath));

                    returnValue = new FileHashState();
                    returnValue.Initialize();
                    AddToStateByFileNameLookUp(fileName, returnValue);
                    return returnValue;
                }

                lock (_stateBySiteAssetLibraryHashLookUpSyncLock)
                {
                    if (_stateBySiteAssetLibraryHashLookUp.ContainsKey(hashedSiteAssetLibPath) == true)
                    {
                        // The file is cached with the shared asset library state, so changes made
                        // through it are saved with that library.
                        AddToStateByFileNameLookUp(fileName, _stateBySiteAssetLibraryHashLookUp[hashedSiteAssetLibPath]);
                        return _stateBySiteAssetLibraryHashLookUp[hashedSiteAssetLibPath];
                    }
                    else
                    {
                        DebugWriter.WriteLine(WriterCategories.Join("warning",
							"filesync"),
							String.Format("HashedSiteAssetLibPath NOT present in lookup for file: {0}, AssetLibraryPath: {1}", fileName, assetLibraryPath));

                        returnValue = new FileHashState();
                        returnValue.Initialize();
                        AddToStateByFileNameLookUp(fileName, returnValue);
                        return returnValue;
                    }
                }
            }

            // A matched site path whose folder is missing gets a cached empty state instead of the
            // loaded site state.
            if (Directory.Exists(sitePath) == false)
            {
                // Seems sitePath does not even exist on this server. 

                DebugWriter.WriteLine(WriterCategories.Join("warning",
					"filesync"),
					String.Format("Folder: {0} does not exist on this server for file: {1}.", sitePath, fileName));

                returnValue = new FileHashState();
                returnValue.Initialize();
                AddToStateByFileNameLookUp(fileName, returnValue);
                return returnValue;
            }

            // Found the site this file belongs to; look up its hash.

            hashedSitePath = null;
            lock (_sitePathHashBySitePathLookUpSyncLock)
            {
                // The same key lookup as for asset libraries; sitePath came from this lookup's own
                // keys.
                if (_sitePathHashBySitePathLookUp.ContainsKey(sitePath.ToLower()) == true)
                    hashedSitePath = _sitePathHashBySitePathLookUp[sitePath.ToLower()];
            }

            if (String.IsNullOrEmpty(hashedSitePath))
            {
                // Seems like this file is does not belong to a valid Site Physical Path. We will create an empty FileHashState for this and cache it in the _stateByFileNameLookUp table.

                DebugWriter.WriteLine(WriterCategories.Join("warning",
					"filesync"),
					String.Format("HashedSitePath is EMPTY for file: {0}, SitePath: {1}", fileName, sitePath));

                returnValue = new FileHashState();
                returnValue.Initialize();
                AddToStateByFileNameLookUp(fileName, returnValue);
                return returnValue;
            }

            lock (_stateBySitePathHashLookUpSyncLock)
            {
                if (_stateBySitePathHashLookUp.ContainsKey(hashedSitePath) == true)
                {
                    // Caches the shared site state for this file name so later calls skip the path
                    // search.
                    AddToStateByFileNameLookUp(fileName, _stateBySitePathHashLookUp[hashedSitePath]);
                    return _stateBySitePathHashLookUp[hashedSitePath];
                }
            }

            DebugWriter.WriteLine(WriterCategories.Join("warning",
				"filesync"),
				String.Format("HashedSitePath NOT present in lookup for file: {0}, SitePath: {1}", fileName, sitePath));

            // Reached when the path hash has no loaded state, for example when the site's file
            // failed to load. The file gets a cached empty state.
            returnValue = new FileHashState();
            returnValue.Initialize();
            AddToStateByFileNameLookUp(fileName, returnValue);
            return returnValue;
        }
    }
}

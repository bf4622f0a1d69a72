/*
 * Decides, for a sync between a local folder and a remote folder, which files differ and which
 * folders can be left out of the sync. Both public methods check the inputs, then build lookups
 * that give each file a lowercase path relative to its synced root and a flag for whether its name
 * matches an exclude pattern. A local pass and a remote pass then compare files with the same
 * relative path by last write time and length. GetIncludedFiles stops there and returns the names
 * of the differing files. GetExcludedFolders also collects their folders, mirrors included roots
 * and subfolders between the local and remote roots, and then works out the remaining folders to
 * exclude, folding excluded subfolders into an excluded parent.
 */
namespace Jallavik.FileSync.Common
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Text;

    #endregion

    /// <summary>
    /// Holds no static fields; every method works only on its arguments and either returns new
    /// lists or fills the lists it is given.
    /// </summary>
    public static class DetectChangesHelper
    {
        #region Enums

        /// <summary>
        /// Tells which list of a ChangeResponse a public method filled; Unknown is the value when
        /// ChangeType is never set.
        /// </summary>
        public enum ResponseType
        {
            Unknown = 0,
            IncludedFiles,
            ExcludedFolders
        }

		#endregion Enums

		#region Response

		/// <summary>
		/// Result of both public methods. Both lists start empty, so callers get empty lists rather
		/// than null when validation fails or nothing differs.
		/// </summary>
		public class ChangeResponse
		{
			public ChangeResponse()
			{
				IncludedFiles = new List<string>();
				ExcludedFolders = new List<string>();
			}

			public List<string> IncludedFiles { get; set; }
			public List<string> ExcludedFolders { get; set; }
			public ResponseType ChangeType { get; set; }
		}

		#endregion Response

		#region Public

		/// <summary>
		/// Returns bare file names, not paths, so two differing files with the same name in
		/// different folders give one entry. Names containing ";." or ",." come back rewritten by
		/// HandleWeirdFileNames. ExcludedFolders stays empty here, and syncParams is not read.
		/// </summary>
		public static ChangeResponse GetIncludedFiles(
	    string localSyncedFolder,
	    string remoteSyncedFolder,
	    FileInfo[] allLocalFiles,
	    List<CachedFileInfo> allRemoteFiles,
	    EkFileSyncScopeFilter syncFilter,
	    ISyncProfile syncParams)
	    {
		    ChangeResponse response = new ChangeResponse();
		    response.ChangeType = ResponseType.IncludedFiles;
		    DebugWriter.WriteLine("filesync","Entered");

		    // On invalid input the response is returned with ChangeType set and both lists empty.
		    if (response.ChangeType == ResponseType.IncludedFiles && !ValidateEntry(allLocalFiles, allRemoteFiles))
		    {
			    return response;
		    }
			
		    //Logic to find out: Files that are not included in the sync and files that require syncing.
		    CreateLookUpsForAnalysisResponse createLookUpsForAnalysisResponse = CreateLookUpsForAnalysis(localSyncedFolder,
																																								remoteSyncedFolder,
																																								allLocalFiles,
																																								allRemoteFiles,
																																								syncFilter);
			
		    List<string> includedFiles = new List<string>();
		    // Passing null makes both find passes skip folder collection, since only file names
		    // are needed here.
		    List<string> includedFolderPaths = null;

		    //Step 1: Get included files
		    DebugWriter.WriteLine("filesync", "Going to analyze which files and folders need to be included in the sync. (local search)");
		    // The local pass finds files missing remotely or changed, and the remote pass below
		    // finds files missing locally or changed. A changed pair is seen by both passes, and
		    // the Contains checks inside them keep each name listed only once.
		    FindFilesToBeSyncedWithRefToLocalFiles(allLocalFiles, createLookUpsForAnalysisResponse, includedFiles, includedFolderPaths);

		    DebugWriter.WriteLine("filesync", "Going to analyze which files and folders need to be included in the sync. (remote search)");
		    FindFilesToBeSyncedWithRefToRemoteFiles(allRemoteFiles, createLookUpsForAnalysisResponse, includedFiles, includedFolderPaths);
			
		    DebugWriter.WriteLine("filesync", string.Format("{0} files need to be included in the sync.", includedFiles.Count));

		    response.IncludedFiles = includedFiles;
		    return response;
	    }

	    /// <summary>
	    /// allFolderPaths is the full set of folders that can be excluded; included folders are
	    /// matched against it case-insensitively. The result lists the folders the sync can skip,
	    /// while IncludedFiles carries the differing file names as in GetIncludedFiles.
	    /// </summary>
	    public static ChangeResponse GetExcludedFolders(
      string localSyncedFolder,
      string remoteSyncedFolder,
      FileInfo[] allLocalFiles,
      List<CachedFileInfo> allRemoteFiles,
      EkFileSyncScopeFilter syncFilter,
      ISyncProfile syncParams,
      List<string> allFolderPaths)
	    {
		    ChangeResponse response = new ChangeResponse();
		    response.ChangeType = ResponseType.ExcludedFolders;
		    DebugWriter.WriteLine("filesync", "Entered");

		    if (!ValidateEntry(allLocalFiles, allRemoteFiles))
		    {
			    return response;
		    }
			
		    //Logic to find out: Files that are not included in the sync and files that require syncing.
		    CreateLookUpsForAnalysisResponse createLookUpsForAnalysisResponse = CreateLookUpsForAnalysis(localSyncedFolder,
																																								remoteSyncedFolder,
																																								allLocalFiles,
																																								allRemoteFiles,
																																								syncFilter);
			
		    List<string> includedFiles = new List<string>();
		    // Unlike GetIncludedFiles, a real list here, so both passes record the lowercased
		    // directory of every differing file on each side.
		    List<string> includedFolderPaths = new List<string>();

		    //Step 1: Get included folders
		    DebugWriter.WriteLine("filesync", "Going to analyze which files and folders need to be included in the sync. (local search)");
		    FindFilesToBeSyncedWithRefToLocalFiles(allLocalFiles, createLookUpsForAnalysisResponse, includedFiles, includedFolderPaths);
			
		    DebugWriter.WriteLine("filesync", "Going to analyze which files and folders need to be included in the sync. (remote search)");
		    FindFilesToBeSyncedWithRefToRemoteFiles(allRemoteFiles, createLookUpsForAnalysisResponse, includedFiles, includedFolderPaths);
			
		    DebugWriter.WriteLine("filesync", string.Format("{0} folders need to be included in the sync.", includedFolderPaths.Count));

		    response.IncludedFiles = includedFiles;

		    // When no file differs, ExcludedFolders is left as the constructor's empty list
		    // instead of listing every folder.
		    if (includedFiles == null || includedFiles.Count < 1)
		    {
			    return response;
		    }

		    // Must run before GetExcludedFolderPaths, so that roots and subfolders mirrored to the
		    // other side count as included and are not excluded.
		    IncludedDifferentRootFolderPathsIfTheyAreAnalogousAndIncludedOnOneEnd(syncParams, includedFolderPaths, allFolderPaths, localSyncedFolder);

		    LogIncludedFoldersList(includedFolderPaths);

		    response.ExcludedFolders = GetExcludedFolderPaths(localSyncedFolder,
																												remoteSyncedFolder,
																												allLocalFiles,
																												allRemoteFiles,
																												syncFilter,
																												createLookUpsForAnalysisResponse,
																												includedFolderPaths,
																												allFolderPaths);

		    return response;
	    }
			
		    #endregion

		    #region Private

			/// <summary>
			/// Output, to the trace file, of a list of folders included in the file sync.
			/// </summary>
			/// <param name="includedFolderPaths">collection of folders names to output </param>
		    private static void LogIncludedFoldersList(List<string> includedFolderPaths)
		    {
			    // Joins the paths with ", " into a single trace line; an empty list logs the
			    // message with nothing after the colon.
			    StringBuilder includedFolders = new StringBuilder();
			    for (int j = 0; j < includedFolderPaths.Count; j++)
			    {
				    if (j == 0)
				    {
					    includedFolders.Append(includedFolderPaths[j]);
				    }
				    else
				    {
					    includedFolders.Append(", " + includedFolderPaths[j]);
				    }
			    }

			    DebugWriter.WriteLine("filesync", string.Format("The included folders are: {0}", includedFolders));
		    }
			
		    /// <summary>
		    /// Root folder paths are included if they are analogous between local and remote
		    /// and included on one end only.
		    /// </summary>
		    /// <param name="syncParams">synchronization profile</param>
		    /// <param name="includedFolderPaths">list of included folder paths</param>
		    /// <param name="allFolderPaths">list of all folder paths</param>
		    /// <param name="localSyncedFolder">local folder that we are to synchronize</param>
		    private static void IncludedDifferentRootFolderPathsIfTheyAreAnalogousAndIncludedOnOneEnd(
		ISyncProfile syncParams,
		List<string> includedFolderPaths,
		List<string> allFolderPaths,
		string localSyncedFolder)
		    {

			    // The synced folder is checked against the profile's local roots in this order,
			    // ignoring case. Only the first match gets mirrored, and a folder that matches
			    // none of them gets no mirroring.
			    if (string.Compare(localSyncedFolder, syncParams.AssetLibraryPath, true) == 0)
			    {
				    HandleRootFolderPathInclusion(includedFolderPaths, allFolderPaths, syncParams.AssetLibraryPath, syncParams.RemoteAssetLibraryPath);
			    }
			    else if (string.Compare(localSyncedFolder, syncParams.AssetsPath, true) == 0)
			    {
				    HandleRootFolderPathInclusion(includedFolderPaths, allFolderPaths, syncParams.AssetsPath, syncParams.RemoteAssetsPath);
			    }
			    else if (string.Compare(localSyncedFolder, syncParams.PrivateAssetsPath, true) == 0)
			    {
				    HandleRootFolderPathInclusion(includedFolderPaths, allFolderPaths, syncParams.PrivateAssetsPath, syncParams.RemotePrivateAssetsPath);
			    }
			    else if (string.Compare(localSyncedFolder, syncParams.UploadedFilesPath, true) == 0)
			    {
				    HandleRootFolderPathInclusion(includedFolderPaths, allFolderPaths, syncParams.UploadedFilesPath, syncParams.RemoteUploadedFilesPath);
			    }
			    else if (string.Compare(localSyncedFolder, syncParams.UploadedImagesPath, true) == 0)
			    {
				    HandleRootFolderPathInclusion(includedFolderPaths, allFolderPaths, syncParams.UploadedImagesPath, syncParams.RemoteUploadedImagesPath);
			    }
			    else if (string.Compare(localSyncedFolder, syncParams.WorkareaPath, true) == 0)
			    {
				    HandleRootFolderPathInclusion(includedFolderPaths, allFolderPaths, syncParams.WorkareaPath, syncParams.RemoteWorkareaPath);
			    }
			    else if (string.Compare(localSyncedFolder, syncParams.SitePath, true) == 0)
			    {
				    HandleRootFolderPathInclusion(includedFolderPaths, allFolderPaths, syncParams.SitePath, syncParams.RemoteSitePath);
			    }

			    DebugWriter.WriteLine("filesync", "Completed handling root folder path inclusion.");
		    }

		    /// <summary>
		    /// Logic for including root folder paths if they are analogously named
		    /// and both sides exists but included on one side only
		    /// </summary>
		    /// <param name="includedFolderPaths">list of included folder paths</param>
		    /// <param name="allFolderPaths">list of all folder paths</param>
		    /// <param name="localPath">local path</param>
		    /// <param name="remotePath">remote path</param>
		    private static void HandleRootFolderPathInclusion(
		List<string> includedFolderPaths,
		List<string> allFolderPaths,
		string localPath,
		string remotePath)
		    {
			    // Root mirroring: if the local root is already included, the remote root is added,
			    // and then the reverse. Roots are added lowercased without checking
			    // allFolderPaths, unlike the subfolders below.
			    string includedFolderPath = includedFolderPaths.Where(p => string.Compare(p, localPath, true) == 0).FirstOrDefault();
			    //If local is included, include remote, conversely if the remote is already included the local will be required
			    if (!string.IsNullOrEmpty(includedFolderPath) && !includedFolderPaths.Exists(i => string.Compare(i, remotePath, true) == 0))
			    {
				    includedFolderPaths.Add(remotePath.ToLower());
			    }
			    includedFolderPath = includedFolderPaths.Where(p => string.Compare(p, remotePath, true) == 0).FirstOrDefault();
			    //If remote is included, include local, conversely if the remote is already included the local will be required
			    if (!string.IsNullOrEmpty(includedFolderPath) && !includedFolderPaths.Exists(i => string.Compare(i, localPath, true) == 0))
			    {
				    includedFolderPaths.Add(localPath.ToLower());
			    }

			    // Subfolders of the local root are found by lowercase string prefix and mapped to
			    // the remote side by replacing the lowercased local root text with the lowercased
			    // remote root. This relies on the find passes storing paths lowercased. Example:
			    // with local "C:\Local\Assets" and remote "D:\Remote\Assets", included
			    // "c:\local\assets\img" maps to "d:\remote\assets\img". That path is added only if
			    // allFolderPaths holds it and it is not already included.
			    List<string> includedSubfolders = includedFolderPaths.Where(p => string.Compare(p, localPath, true) != 0 && p.ToLower().StartsWith(localPath.ToLower())).ToList();
			    if (includedSubfolders.Count > 0)
			    {
				    for (int i = 0; i < includedSubfolders.Count; i++)
				    {
					    string remoteIncludedFolder = includedSubfolders[i].Replace(localPath.ToLower(), remotePath.ToLower());
					    if (!includedFolderPaths.Exists(p => string.Compare(p, remoteIncludedFolder, true) == 0))
					    {
						    if (allFolderPaths.Exists(a => string.Compare(a, remoteIncludedFolder, true) == 0))
						    {
							    includedFolderPaths.Add(remoteIncludedFolder.ToLower());
						    }
					    }
				    }
			    }

			    // Same mapping in the other direction. Because it runs after the local-to-remote
			    // pass, it also sees the remote paths just added. Mapping those back gives local
			    // paths that are already in the list, which the Exists check skips.
			    List<string> includedRemoteSubfolders = includedFolderPaths.Where(p => string.Compare(p, remotePath, true) != 0 && p.ToLower().StartsWith(remotePath.ToLower())).ToList();
			    if (includedRemoteSubfolders.Count > 0)
			    {
				    for (int i = 0; i < includedRemoteSubfolders.Count; i++)
				    {
					    string localIncludedFolder = includedRemoteSubfolders[i].Replace(remotePath.ToLower(), localPath.ToLower());
					    if (allFolderPaths.Exists(a => string.Compare(a, localIncludedFolder, true) == 0))
					    {
						    if (!includedFolderPaths.Exists(p => string.Compare(p, localIncludedFolder, true) == 0))
						    {
							    includedFolderPaths.Add(localIncludedFolder.ToLower());
						    }
					    }
				    }
			    }
		    }

	    /// <summary>
	    /// Rewrites only the first kind of separator found. If the name has ";." then every ";."
	    /// becomes "*." and any ",." is left alone. Otherwise every ",." becomes "*.". Example:
	    /// "report;.txt" becomes "report*.txt". A name with neither comes back unchanged.
	    /// </summary>
	    private static string HandleWeirdFileNames(string includedFileName)
            {
                if (includedFileName.IndexOf(";.") > -1)
                {
                        return includedFileName.Replace(";.", "*.");
                }
                else if (includedFileName.IndexOf(",.") > -1)
                {
                    return includedFileName.Replace(",.", "*.");
                }

                return includedFileName; 
            }
		    /// <summary>
		    /// Remote pass. Each remote file must be a key in RemoteFileExcludedLookUp and
		    /// RemoteFileRelativePathLookUp, which CreateLookUpsForAnalysis ensures when it is
		    /// given the same list. Files flagged as excluded by name are skipped entirely.
		    /// </summary>
		    private static void FindFilesToBeSyncedWithRefToRemoteFiles(
		    List<CachedFileInfo> allRemoteFiles,
		    CreateLookUpsForAnalysisResponse response,
		    List<string> includedFiles,
		    List<string> includedFolderPaths)
		    {
			    string key = null;
			    FileInfo localFile = null;

			    for (int j = 0; j < allRemoteFiles.Count; j++)
			    {
				    if (response.RemoteFileExcludedLookUp[allRemoteFiles[j]] == false)
				    {
					    key = response.RemoteFileRelativePathLookUp[allRemoteFiles[j]];
					    if (response.LocalFileObjectLookUp.ContainsKey(key))
					    {
						    localFile = response.LocalFileObjectLookUp[response.RemoteFileRelativePathLookUp[allRemoteFiles[j]]];
					    }
					    else
					    {
						    localFile = null;
					    }
					    if (localFile != null)
					    {
						    // FileInfo caches size and times from its first read, so Refresh makes
						    // the comparison use the current values on disk.
						    localFile.Refresh();
					    }

					    // A file counts as different when it has no local counterpart, or when its
					    // UTC write time or length is not exactly equal. There is no tolerance, so
					    // a one-tick time difference is enough.
					    if (localFile == null || (localFile != null && (localFile.LastWriteTimeUtc != allRemoteFiles[j].LastWriteTimeUtc || localFile.Length != allRemoteFiles[j].Length)))
					    {
						    // File names are deduplicated case-sensitively. Folder paths are
						    // lowercased before the check, so they deduplicate regardless of case.
						    if (includedFiles != null && !includedFiles.Contains(HandleWeirdFileNames(allRemoteFiles[j].Name)))
						    {
							    includedFiles.Add(HandleWeirdFileNames(allRemoteFiles[j].Name));
						    }
						    if (includedFolderPaths != null && !includedFolderPaths.Contains(allRemoteFiles[j].DirectoryName.ToLower()))
						    {
							    includedFolderPaths.Add(allRemoteFiles[j].DirectoryName.ToLower());
						    }

						    // When both sides exist, both names and both directories are recorded,
						    // so the pair is handled on each end.
						    if (localFile != null)
						    {
							    if (includedFiles != null && !includedFiles.Contains(HandleWeirdFileNames(localFile.Name)))
							    {
								    includedFiles.Add(HandleWeirdFileNames(localFile.Name));
							    }
							    if (includedFolderPaths != null && !includedFolderPaths.Contains(localFile.DirectoryName.ToLower()))
							    {
								    includedFolderPaths.Add(localFile.DirectoryName.ToLower());
							    }
						    }
					    }
				    }
			    }
		    }

		    /// <summary>
		    /// Local pass, the mirror of the remote pass. Unlike that pass, every non-excluded
		    /// local file is refreshed before the check, even when it has no remote counterpart.
		    /// </summary>
		    private static void FindFilesToBeSyncedWithRefToLocalFiles(
		    FileInfo[] allLocalFiles,
		    CreateLookUpsForAnalysisResponse response,
		    List<string> includedFiles,
		    List<string> includedFolderPaths)
		    {
			    string key = null;
			    CachedFileInfo remoteFile = null;

			    for (int j = 0; j < allLocalFiles.Length; j++)
			    {
				    if (response.LocalFileExcludedLookUp[allLocalFiles[j]] == false)
				    {
					    key = response.LocalFileRelativePathLookUp[allLocalFiles[j]];
					    if (response.RemoteFileObjectLookUp.ContainsKey(key))
					    {
						    remoteFile = response.RemoteFileObjectLookUp[response.LocalFileRelativePathLookUp[allLocalFiles[j]]];
					    }
					    else
					    {
						    remoteFile = null;
					    }
					    allLocalFiles[j].Refresh();
					    if (remoteFile == null || (remoteFile != null && (remoteFile.LastWriteTimeUtc != allLocalFiles[j].LastWriteTimeUtc || remoteFile.Length != allLocalFiles[j].Length)))
					    {
						    if (includedFiles != null && !includedFiles.Contains(HandleWeirdFileNames(allLocalFiles[j].Name)))
						    {
							    includedFiles.Add(HandleWeirdFileNames(allLocalFiles[j].Name));
						    }
						    if (includedFolderPaths != null && !includedFolderPaths.Contains(allLocalFiles[j].DirectoryName.ToLower()))
						    {
							    includedFolderPaths.Add(allLocalFiles[j].DirectoryName.ToLower());
						    }

						    if (remoteFile != null)
						    {
							    if (includedFiles != null && !includedFiles.Contains(HandleWeirdFileNames(remoteFile.Name)))
							    {
								    includedFiles.Add(HandleWeirdFileNames(remoteFile.Name));
							    }
							    if (includedFolderPaths != null && !includedFolderPaths.Contains(remoteFile.DirectoryName.ToLower()))
							    {
								    includedFolderPaths.Add(remoteFile.DirectoryName.ToLower());
							    }
						    }
					    }
				    }
			    }
		    }

		    /// <summary>
		    /// Produces the folders to leave out. It starts from the folders that are not included
		    /// and not an ancestor of an included folder. It then drops excluded subfolders when
		    /// their parent already covers every subfolder under it. Last, it removes paths that
		    /// equal or end with a SubdirectoryExcludes entry, ignoring case. Several parameters
		    /// are not read.
		    /// </summary>
		    private static List<string> GetExcludedFolderPaths(
		    string localSyncedFolder,
		    string remoteSyncedFolder,
		    FileInfo[] allLocalFiles,
		    List<CachedFileInfo> allRemoteFiles,
		    EkFileSyncScopeFilter syncFilter,
		    CreateLookUpsForAnalysisResponse response,
		    List<string> includedFolderPaths,
		    List<string> allFolderPaths)
		    {
			    string includedFolderPath;
			    DebugWriter.WriteLine("filesync", "Entered");

			    //Exclude folders
			    List<string> excludedFolderPaths = null;
			    // Below 5000 folders the filter runs sequentially; at 5000 or more it runs through
			    // PLINQ, which may return items in a different order. Order does not matter,
			    // because the list is re-sorted by length below. Distinct here compares
			    // case-sensitively.
			    if (allFolderPaths.Count < 5000)
			    {
				    excludedFolderPaths = allFolderPaths.Where(p => !includedFolderPaths.Exists(i => string.Compare(i, p, true) == 0)).Distinct().ToList();
			    }
			    else
			    {
				    excludedFolderPaths = allFolderPaths.AsParallel().Where(p => !includedFolderPaths.Exists(i => string.Compare(i, p, true) == 0)).Distinct().ToList();
			    }

			    //Remove excluded folder paths if already exists in included folder
			    var excludedFolderPathsToRemove = new List<string>();
			    for (int i = 0; i < excludedFolderPaths.Count; i++)
			    {
				    // An excluded folder that is a prefix of any included folder is put back into
				    // the sync, so its included descendants can still be reached. The test is a
				    // plain string prefix, so "c:\a\img" also matches an included "c:\a\images".
				    includedFolderPath = includedFolderPaths.Where(p => p.ToLower().StartsWith(excludedFolderPaths[i].ToLower())).FirstOrDefault();
				    if (!string.IsNullOrEmpty(includedFolderPath))
				    {
					    excludedFolderPathsToRemove.Add(excludedFolderPaths[i]);
				    }
			    }
			    for (int i = 0; i < excludedFolderPathsToRemove.Count; i++)
			    {
				    excludedFolderPaths.RemoveAll(efp => string.Compare(efp, excludedFolderPathsToRemove[i], true) == 0);
			    }

			    DebugWriter.WriteLine("filesync", string.Format("{0} folders need to be excluded from the sync.", excludedFolderPaths.Count));

			    //Step 2: Reduce the number of excluded folder paths by removing sub-folders when all sub-folders under a root folder are excluded from the sync.
			    //This will help avoid exceeding the max query string for the sites on which these changes will be implemented.
			    if (excludedFolderPaths.Count < 2)
			    {
				    return excludedFolderPaths;
			    }
			    DebugWriter.WriteLine("filesync", "Going to reduce the number of excluded folder paths by removing sub-folders when all sub-folders under a root folder are excluded from the sync.");
			    // Sorting and then bucketing by length lets the next loops test only shorter paths
			    // as ancestors, or only longer paths as descendants.
			    excludedFolderPaths = excludedFolderPaths.OrderBy(p => p.Length).ToList();
			    string excludedFolderKey = null;

			    var excludedFoldersByLength = new Dictionary<int, List<string>>();
			    for (int j = 0; j < excludedFolderPaths.Count; j++)
			    {
				    int pathLength = excludedFolderPaths[j].Length;
				    if (excludedFoldersByLength.ContainsKey(pathLength))
				    {
					    excludedFoldersByLength[pathLength].Add(excludedFolderPaths[j]);
				    }
				    else
				    {
					    excludedFoldersByLength[pathLength] = new List<string>() { excludedFolderPaths[j] };
				    }
			    }

			    var temporaryExcludedFolders = new List<string>();

			    string item;

			    //Finding the count of sub folders
			    var subFolderCountCache = new Dictionary<string, int>();
			    // Fills subFolderCountCache: for each excluded folder, how many entries of
			    // allFolderPaths lie under it by case-insensitive prefix. The folder itself is not
			    // counted, and duplicate entries in allFolderPaths are counted each time.
			    for (int j = 0; j < allFolderPaths.Count; j++)
			    {
				    item = allFolderPaths[j];
				    temporaryExcludedFolders.Clear();

				    #region For items shorther than current item

				    //Collect all items with shorter length
				    foreach (var k in excludedFoldersByLength)
				    {
					    if (k.Key < item.Length)
					    {
						    temporaryExcludedFolders.AddRange(excludedFoldersByLength[k.Key]);
					    }
				    }

				    for (int i = 0; i < temporaryExcludedFolders.Count; i++)
				    {
					    excludedFolderKey = temporaryExcludedFolders[i];

					    if (string.Compare(item, excludedFolderKey, true) != 0
						    && item.ToLower().StartsWith(excludedFolderKey.ToLower()))
					    {
						    if (subFolderCountCache.ContainsKey(excludedFolderKey))
						    {
							    subFolderCountCache[excludedFolderKey]++;
						    }
						    else
						    {
							    subFolderCountCache[excludedFolderKey] = 1;
						    }
					    }
				    }

				    #endregion
			    }

			    //Find all subfolders for a given key
			    var folderToFolders = new Dictionary<string, List<string>>();
			    // Fills folderToFolders: for each excluded folder, the longer excluded folders
			    // under it by the same prefix rule. Folders with no excluded descendants get no
			    // entry.
			    for (int i = 0; i < excludedFolderPaths.Count; i++)
			    {
				    excludedFolderKey = excludedFolderPaths[i];

				    temporaryExcludedFolders.Clear();

				    #region For items longer than current item

				    foreach (var k in excludedFoldersByLength)
				    {
					    if (k.Key > excludedFolderKey.Length)
					    {
						    temporaryExcludedFolders.AddRange(excludedFoldersByLength[k.Key]);
					    }
				    }

				    var matchingExcludedFolders = temporaryExcludedFolders.AsParallel()
					    .Where(p => string.Compare(p, excludedFolderKey, true) != 0
						    && p.ToLower().StartsWith(excludedFolderKey.ToLower())).ToList();

				    if (matchingExcludedFolders != null
					    && matchingExcludedFolders.Count > 0)
				    {
					    if (folderToFolders.ContainsKey(excludedFolderKey))
					    {
						    folderToFolders[excludedFolderKey].AddRange(matchingExcludedFolders);
					    }
					    else
					    {
						    folderToFolders[excludedFolderKey] = matchingExcludedFolders;
					    }
				    }

				    DebugWriter.Write("#", 2);

				    #endregion
			    }

			    //Find the count
			    string excludedFolderCountKey = null;
			    List<string> excludedConvertedFolders = null;
			    int folderAllSubCount = 0;
			    List<string> foldersToBeRemoved = new List<string>();
			    // When the number of excluded descendants equals the number of all descendants,
			    // the parent alone covers them, so the descendants are marked for removal.
			    // Example: excluded "c:\s\a", "c:\s\a\x" and "c:\s\a\y", with exactly x and y
			    // under a in allFolderPaths, gives 2 == 2. Then x and y are dropped and only
			    // "c:\s\a" stays. A folder with no descendants gives 0 == 0 and marks nothing.
			    for (int j = 0; j < excludedFolderPaths.Count; j++)
			    {
				    excludedFolderCountKey = excludedFolderPaths[j];

				    if (folderToFolders.ContainsKey(excludedFolderCountKey))
				    {
					    excludedConvertedFolders = folderToFolders[excludedFolderCountKey];
				    }
				    else
				    {
					    excludedConvertedFolders = new List<string>();
				    }

				    if (subFolderCountCache.ContainsKey(excludedFolderCountKey))
				    {
					    folderAllSubCount = subFolderCountCache[excludedFolderCountKey];
				    }
				    else
				    {
					    folderAllSubCount = 0;
				    }

				    if (excludedConvertedFolders != null
					    && excludedConvertedFolders.Count == folderAllSubCount)
				    {
					    //sub folders that are to be removed
					    for (int i = 0; i < excludedConvertedFolders.Count; i++)
					    {
						    if (!foldersToBeRemoved.Contains(excludedConvertedFolders[i]))
						    {
							    foldersToBeRemoved.Add(excludedConvertedFolders[i]);
						    }
					    }
				    }
			    }

			    //Remove sub folders that need to be removed
			    excludedFolderPaths.RemoveAll(p => foldersToBeRemoved.Exists(c => string.Compare(c, p, true) == 0));

			    //Remove sub folders that need to be presync'd
			    excludedFolderPaths = excludedFolderPaths.Where(p => !syncFilter.SubdirectoryExcludes.Exists(s => string.Compare(s, p, true) == 0 || p.ToLower().EndsWith(s.ToLower()))).ToList();

			    DebugWriter.WriteLine("filesync", string.Format("{0} optimized excluded folder's found.", excludedFolderPaths.Count));

			    return excludedFolderPaths;
		    }

		    /// <summary>
		    /// Fails when either input is null, or both are non-null and empty.
		    /// </summary>
		    private static bool ValidateEntry(FileInfo[] allLocalFiles, List<CachedFileInfo> allRemoteFiles)
		    {
			    if (allLocalFiles == null || allRemoteFiles == null)
			    {
				    DebugWriter.WriteLine("filesync", "Exiting as allLocalFiles or allRemoteFiles is null.");
				    return false;
			    }
			    // Passes when only one side is empty, so files that exist on just one end still
			    // get analyzed.
			    if (allLocalFiles != null && allLocalFiles.Length == 0 && allRemoteFiles != null && allRemoteFiles.Count == 0)
			    {
				    DebugWriter.WriteLine("filesync", "Exiting as allLocalFiles and allRemoteFiles are EMPTY.");
				    return false;
			    }

			    return true;
		    }

		    /// <summary>
		    /// Lookups built once per public call and read by both find passes. FileInfo does not
		    /// override Equals, so its keys match by reference. The passes therefore have to index
		    /// with the same array objects that were added here.
		    /// </summary>
		    private class CreateLookUpsForAnalysisResponse
		    {
			    internal CreateLookUpsForAnalysisResponse()
			    {
				    LocalFileExcludedLookUp = new Dictionary<FileInfo, bool>();
				    LocalFileObjectLookUp = new Dictionary<string, FileInfo>();
				    LocalFileRelativePathLookUp = new Dictionary<FileInfo, string>();

				    RemoteFileExcludedLookUp = new Dictionary<CachedFileInfo, bool>();
				    RemoteFileObjectLookUp = new Dictionary<string, CachedFileInfo>();
				    RemoteFileRelativePathLookUp = new Dictionary<CachedFileInfo, string>();
			    }

			    /// <summary>
			    /// The relative path is the full path lowercased, with every occurrence of the
			    /// lowercased synced root removed.
			    /// </summary>
			    public Dictionary<FileInfo, string> LocalFileRelativePathLookUp { get; set; }
			    public Dictionary<CachedFileInfo, string> RemoteFileRelativePathLookUp { get; set; }

			    /// <summary>
			    /// True when the file name matched a FileNameExcludes pattern; such files are
			    /// skipped by the find passes.
			    /// </summary>
			    public Dictionary<FileInfo, bool> LocalFileExcludedLookUp { get; set; }
			    public Dictionary<CachedFileInfo, bool> RemoteFileExcludedLookUp { get; set; }

			    /// <summary>
			    /// Keyed by relative path, so each pass can find a file's counterpart on the other
			    /// side.
			    /// </summary>
			    public Dictionary<string, CachedFileInfo> RemoteFileObjectLookUp { get; set; }
			    public Dictionary<string, FileInfo> LocalFileObjectLookUp { get; set; }
		    }

		    /// <summary>
		    /// Example: root "C:\Site" and file "C:\Site\Docs\A.txt" give relative path
		    /// "\docs\a.txt". Both object lookups use Dictionary.Add, so two files on one side that
		    /// yield the same relative path make the call throw.
		    /// </summary>
		    private static CreateLookUpsForAnalysisResponse CreateLookUpsForAnalysis(
		    string localSyncedFolder,
		    string remoteSyncedFolder,
		    FileInfo[] allLocalFiles,
		    List<CachedFileInfo> allRemoteFiles,
		    EkFileSyncScopeFilter syncFilter)
		    {
			    CreateLookUpsForAnalysisResponse response = new CreateLookUpsForAnalysisResponse();

			    List<string> lcaseFileNamesToExclude = new List<string>();
			    // Without FileNameExcludes the pattern list stays empty, and every file is flagged
			    // as not excluded.
			    if (syncFilter.FileNameExcludes != null)
			    {
				    lcaseFileNamesToExclude = syncFilter.FileNameExcludes.Select(p => p.ToLower()).ToList<string>();
			    }
			    DebugWriter.WriteLine("filesync", string.Format("{0} file names are excluded in the sync", lcaseFileNamesToExclude.Count));

			    string fileNameFound = null;
			    for (int i = 0; i < allLocalFiles.Length; i++)
			    {
				    response.LocalFileRelativePathLookUp.Add(allLocalFiles[i], allLocalFiles[i].FullName.ToLower().Replace(localSyncedFolder.ToLower(), ""));
				    response.LocalFileObjectLookUp.Add(allLocalFiles[i].FullName.ToLower().Replace(localSyncedFolder.ToLower(), ""), allLocalFiles[i]);
				    if (lcaseFileNamesToExclude.Count > 0)
				    {
					    // A local name is excluded if, in lowercase, it equals a pattern or the
					    // pattern with every "*" removed, or if it starts or ends with that
					    // stripped text. Example: "*.tmp" becomes ".tmp" and excludes "a.tmp" by
					    // suffix. "~*" becomes "~" and excludes "~a.doc" by prefix.
					    fileNameFound = lcaseFileNamesToExclude.Where(
						    p => allLocalFiles[i].Name.ToLower() == p
						    || allLocalFiles[i].Name.ToLower() == p.Replace("*", "")
						    || allLocalFiles[i].Name.ToLower().StartsWith(p.Replace("*", ""))
						    || allLocalFiles[i].Name.ToLower().EndsWith(p.Replace("*", ""))
						    ).FirstOrDefault();
					    response.LocalFileExcludedLookUp.Add(allLocalFiles[i], fileNameFound == null ? false : true);
				    }
				    else
				    {
					    response.LocalFileExcludedLookUp.Add(allLocalFiles[i], false);
				    }
			    }
			    DebugWriter.WriteLine("filesync", "Created local file lookups.");

			    for (int i = 0; i < allRemoteFiles.Count; i++)
			    {
				    response.RemoteFileRelativePathLookUp.Add(allRemoteFiles[i], allRemoteFiles[i].FullName.ToLower().Replace(remoteSyncedFolder.ToLower(), ""));
				    response.RemoteFileObjectLookUp.Add(allRemoteFiles[i].FullName.ToLower().Replace(remoteSyncedFolder.ToLower(), ""), allRemoteFiles[i]);
				    if (lcaseFileNamesToExclude.Count > 0)
				    {
					    // Remote names get the same tests except the starts-with one. So "~*"
					    // excludes "~a.doc" locally but not remotely, while "*.tmp" behaves the
					    // same on both sides.
					    fileNameFound = lcaseFileNamesToExclude.Where(p => allRemoteFiles[i].Name.ToLower() == p
						    || allRemoteFiles[i].Name.ToLower() == p.Replace("*", "")
						    || allRemoteFiles[i].Name.ToLower().EndsWith(p.Replace("*", ""))).FirstOrDefault();
					    response.RemoteFileExcludedLookUp.Add(allRemoteFiles[i], fileNameFound == null ? false : true);
				    }
				    else
				    {
					    response.RemoteFileExcludedLookUp.Add(allRemoteFiles[i], false);
				    }
			    }
			    DebugWriter.WriteLine("filesync", "Created remote file lookups.");

			    return response;
		    }
		    #endregion
	    }
}

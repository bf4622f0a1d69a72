using System;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Framework
{
	/// <summary>
	/// Moves the changes the remote server skipped into the initiating server's skipped list.
	/// </summary>
	public static class SkippedFilesHandler
	{
		/// <summary>
		/// Takes the remote provider's skipped list into remoteSkippedChangeList and adds each of
		/// its entries to skippedChangeList, with the remote folder in its paths replaced by the
		/// local folder, so both sides are saved under one sync id.
		/// </summary>
		public static void ConvertRemoteSkippedChangesIntoLocal(
			InitiatingServerRemoteFileSyncProviderState remoteState,
			ISyncProfile profile,
			FolderToSync folderToSync,
			ref FileSyncStatusInfoList remoteSkippedChangeList,
			FileSyncStatusInfoList skippedChangeList,
			string localFolderPath,
			string remoteFolderPath)
		{
			remoteSkippedChangeList = remoteState != null ? remoteState.RemoteSkippedChangeList : null;
			if (remoteSkippedChangeList == null || skippedChangeList == null)
			{
				return;
			}

			foreach (FileSyncStatusInfo remoteInfo in remoteSkippedChangeList)
			{
				if (remoteInfo == null)
				{
					continue;
				}

				skippedChangeList.Add(new FileSyncStatusInfo
				{
					ChangeData = remoteInfo.ChangeData,
					ChangeType = remoteInfo.ChangeType,
					CurrentFilePath = ToLocalPath(remoteInfo.CurrentFilePath, localFolderPath, remoteFolderPath),
					NewFilePath = ToLocalPath(remoteInfo.NewFilePath, localFolderPath, remoteFolderPath),
					Exception = remoteInfo.Exception,
					EWSServerName = remoteInfo.EWSServerName,
					SkipReason = remoteInfo.SkipReason
				});
			}

			DebugWriter.WriteLine("filesync", string.Format("Moved {0} remote skipped changes of folder '{1}' (SyncID={2}) into the local list.",
				remoteSkippedChangeList.Count, localFolderPath, profile != null ? profile.SyncID.ToString() : "NULL"));
		}

		private static string ToLocalPath(string remotePath, string localFolderPath, string remoteFolderPath)
		{
			if (string.IsNullOrEmpty(remotePath) || string.IsNullOrEmpty(remoteFolderPath) || localFolderPath == null
				|| !remotePath.StartsWith(remoteFolderPath, StringComparison.OrdinalIgnoreCase))
			{
				return remotePath;
			}

			return localFolderPath + remotePath.Substring(remoteFolderPath.Length);
		}
	}
}

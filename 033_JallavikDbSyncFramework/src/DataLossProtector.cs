using System.Collections.Generic;
using System.Linq;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Framework {
	/// <summary>
	///  This class has static members that implement functionality applicable to synchronization for preventing base table, scheduler table, and tracking table data from being deleted unintentionally.
	/// </summary>
	/// <remarks>
	///  The truncation script type is <see cref="ScriptType.RemoteTruncate"/> in the case of base tables.
	///  In the case of scheduler table and tracking table, the deletion script is <see cref="ScriptType.LocalDelete"/> and <see cref="ScriptType.RemoteDelete"/>.
	/// 
	///  If unintended cases are detected, a warning message must be logged or an <see cref="UnexpectedDataLossPotentialException"/> must be thrown.
	/// </remarks>
	internal static class DataLossProtector {
		/// <summary>
		/// Filters both script lists down to the three data-removing script types and checks each
		/// one against the request; any single check may throw, which stops the whole sync before
		/// scripts run.
		/// </summary>
		internal static void CheckAgainstPotentialUnintendedDataLoss(ScriptType[] scriptsForReceivingDatabase,
			ScriptType[] scriptsForSendingDatabase, DataSyncRequest dataSyncRequest) {
			List<ScriptType> scriptsForReceivingDatabaseToCheck = scriptsForReceivingDatabase.Where(p => (p == ScriptType.RemoteTruncate) || (p == ScriptType.LocalDelete) || (p == ScriptType.RemoteDelete)).ToList();
			List<ScriptType> scriptsForSendingDatabaseToCheck = scriptsForSendingDatabase.Where(p => (p == ScriptType.RemoteTruncate) || (p == ScriptType.LocalDelete) || (p == ScriptType.RemoteDelete)).ToList();

			if (scriptsForReceivingDatabaseToCheck == null && scriptsForSendingDatabaseToCheck == null) {
				return;
			}
			// The Where/ToList results are never null, so this emptiness test is the real early
			// exit when neither side carries a truncate or delete script.
			if (scriptsForReceivingDatabaseToCheck.Count == 0 && scriptsForSendingDatabaseToCheck.Count == 0) {
				// Nothing to check really.
				return;
			}

			// Check the scripts with receive/pull flag
			for (int i = 0; i < scriptsForReceivingDatabaseToCheck.Count; i++) {
				CheckTruncationScriptAgainstDataSyncRequest(scriptsForReceivingDatabaseToCheck[i], dataSyncRequest);
			}
			// Check the scripts with send/push flag
			for (int i = 0; i < scriptsForSendingDatabaseToCheck.Count; i++) {
				CheckTruncationScriptAgainstDataSyncRequest(scriptsForSendingDatabaseToCheck[i], dataSyncRequest);
			}
		}

		internal static void CheckTruncationScriptAgainstDataSyncRequest(ScriptType type, DataSyncRequest dataSyncRequest) {
			switch (type) {
				case ScriptType.RemoteTruncate:
					// && binds tighter than ||, so truncation is allowed when IsInitialSync is
					// true or ForceInitialSync is set; a null IsInitialSync counts as not initial.
					if (dataSyncRequest.IsInitialSync.HasValue && dataSyncRequest.IsInitialSync.Value || dataSyncRequest.ForceInitialSync) {
						DebugWriter.WriteLine(WriterCategories.Join("warning", "dbsync"), "Base table truncation will happen as intended because this is either a forced initial sync (as configured) or it has been detected as an Initial Sync.");
						return;
					} else if (CommonConfig.EnableDatabaseSyncTruncationProtection()) {
						throw (new UnexpectedDataLossPotentialException("Base table truncation will happen if this eSync proceeds further. This validation can be overriden via configuration."));
					}
					break;
				case ScriptType.LocalDelete:
					// Scheduler row deletes on the local side are only expected for a backup
					// restore sync; a forced initial sync does not exempt them, unlike the remote
					// case below.
					if (dataSyncRequest.SyncScopeProvider == SyncScopeProvider.BackupRestoreSync) {
						DebugWriter.WriteLine(WriterCategories.Join("warning", "dbsync"), "Scheduler table row deletes will happen as intended because this is a backup restore sync (as configured).");
						return;
					}
					else if (CommonConfig.EnableDatabaseSyncTruncationProtection()) {
						throw (new UnexpectedDataLossPotentialException("Scheduler table row deletes will happen if this eSync proceeds further. This validation can be overriden via configuration."));
					}
					break;

				case ScriptType.RemoteDelete:
					// Remote deletes are accepted for either a backup restore sync or a forced
					// initial sync; a detected (not forced) initial sync is not enough.
					if (dataSyncRequest.SyncScopeProvider == SyncScopeProvider.BackupRestoreSync || dataSyncRequest.ForceInitialSync) {
						DebugWriter.WriteLine(WriterCategories.Join("warning", "dbsync"), "Scheduler table truncation will happen as intended because this is either a backup restore sync OR a forced initial sync (as configured).");
						return;
					}
					else if (CommonConfig.EnableDatabaseSyncTruncationProtection()) {
						throw (new UnexpectedDataLossPotentialException("Tracking table truncation will happen if this eSync proceeds further. This validation can be overriden via configuration.")); ;
					}
					break;

				// Other script types remove no data and need no check.
				default:
					return;
			} // switch end
		}
	}
}

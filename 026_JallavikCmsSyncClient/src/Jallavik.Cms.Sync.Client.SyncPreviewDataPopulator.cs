/*
 * Turns raw sync preview results into ChangeSet entries: file results arrive as nested
 * dictionaries keyed by change side, and database results as a single-table DataSet. File entries
 * replace whatever the preview held, while database rows are appended to an existing change set
 * with duplicates skipped.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
	internal static class SyncPreviewDataPopulator
	{
		internal static void PopulateFileSyncPreviewData(SyncPreviewData previewData, Dictionary<string, Dictionary<string, string>> result)
		{
			// Both change sets are recreated on every call, so earlier file and database changes
			// in previewData are discarded, and a null or empty result still leaves two empty
			// lists.
			previewData.LocalChanges = new ChangeSet();
			previewData.LocalChanges.fileChanges = new List<FileChange>();
			previewData.RemoteChanges = new ChangeSet();
			previewData.RemoteChanges.fileChanges = new List<FileChange>();
			if (result != null && result.ContainsKey("LocalChanges") && result["LocalChanges"].Count > 0)
			{
				if (previewData.LocalChanges == null)
				{
					previewData.LocalChanges = new ChangeSet();
				}
				if (previewData.LocalChanges.fileChanges == null)
				{
					previewData.LocalChanges.fileChanges = new List<FileChange>();
				}
				foreach (KeyValuePair<string, string> file in result["LocalChanges"])
				{
					// Each inner key is a file name and each value must be an exact,
					// case-sensitive FileChangeType name, otherwise Enum.Parse throws; FilePath is
					// always a single backslash.
					previewData.LocalChanges.fileChanges.Add(new FileChange
					{
						FileName = file.Key,
						FilePath = "\\",
						FileChangeType = (FileChangeType)Enum.Parse(typeof(FileChangeType), file.Value)
					});
				}
			}
			if (result != null && result.ContainsKey("RemoteChanges") && result["RemoteChanges"].Count > 0)
			{
				if (previewData.RemoteChanges == null)
				{
					previewData.RemoteChanges = new ChangeSet();
				}
				if (previewData.RemoteChanges.fileChanges == null)
				{
					previewData.RemoteChanges.fileChanges = new List<FileChange>();
				}
				foreach (KeyValuePair<string, string> file in result["RemoteChanges"])
				{
					previewData.RemoteChanges.fileChanges.Add(new FileChange
					{
						FileName = file.Key,
						FilePath = "\\",
						FileChangeType = (FileChangeType)Enum.Parse(typeof(FileChangeType), file.Value)
					});
				}
			}
		}
		internal static void PopulateDBSyncPreviewData(DataSet changes, ChangeSet targetChangeSet)
		{
			// Rows are read only when the DataSet holds exactly one table; a null DataSet or any
			// other table count adds nothing.
			if (changes != null && changes.Tables.Count == 1)
			{
				if (targetChangeSet.databaseChanges == null)
				{
					targetChangeSet.databaseChanges = new List<DBChange>();
				}
				foreach (DataRow row in changes.Tables[0].Rows)
				{
					DBChange change = new DBChange();
					// Each column is read through LegacyDataParser with -1, an empty string or
					// DateTime.MinValue given as the fallback value.
					change.ID = LegacyDataParser.GetInt64(row["content_id"], -1);
					change.LanguageID = LegacyDataParser.GetInt32(row["content_language"], -1);
					change.FolderID = LegacyDataParser.GetInt64(row["folder_id"],-1);
					change.Title = LegacyDataParser.GetString(row["content_title"], string.Empty);
					change.EditorFirstName = LegacyDataParser.GetString(row["last_edit_fname"], string.Empty);
					change.EditorLastName = LegacyDataParser.GetString(row["last_edit_lname"], string.Empty);
					change.EditDate = LegacyDataParser.GetDateTime(row["last_edit_date"], DateTime.MinValue);
					change.Status = LegacyDataParser.GetString(row["content_status"], string.Empty);
					// EditDate is not compared, so two rows that differ only in edit date keep
					// just the first one.
					if (!targetChangeSet.databaseChanges.Exists(c => change.ID == c.ID && change.LanguageID == c.LanguageID && change.FolderID == c.FolderID && change.Status == c.Status && change.EditorFirstName == c.EditorFirstName && change.EditorLastName == c.EditorLastName && change.Title == c.Title))
					{
						targetChangeSet.databaseChanges.Add(change);
					}
				}
			}
		}
	}
}

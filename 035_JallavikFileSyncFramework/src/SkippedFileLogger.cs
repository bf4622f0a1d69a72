using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Jallavik.FileSync.Common;


namespace Jallavik.FileSync.Framework
{
	/// <summary>
	/// Logs the details of files skipped during upload.
	/// </summary>
	public static class SkippedFileLogger
	{
		#region Public Methods and Operators

		/// <summary>
		/// Logs the classic skipped file details.
		/// </summary>
		/// <param name="changeDataRetriever">
		/// The change data retriever.
		/// </param>
		/// <param name="identifier">
		/// The identifier.
		/// </param>
		public static void LogClassicSkippedFileDetails(ClassicCachedChangeDataRetriever changeDataRetriever, string identifier)
		{
			// Skipped below log level 5 because the scan below calls File.Exists on every row.
			if (!LogLevel.Allowed(5))
			{
				return;
				// do not waste CPU cycle need now
			}

			// Lists only rows with a non-empty path that are directories or missing files; rows
			// with empty paths are left out, which matches the message text.
			List<ClassicFileDataRetriever> skippedRows =
				changeDataRetriever.CacheData.Values.AsParallel().Where(
					p =>
					!string.IsNullOrEmpty(p.AbsoluteSourceFilePath) &&
					(p.FileData.IsDirectory || !File.Exists(p.AbsoluteSourceFilePath))).ToList();

			var filePaths = new StringBuilder();

			foreach (var skippedRow in skippedRows)
			{
				if (filePaths.Length == 0)
				{
					filePaths.Append(skippedRow.AbsoluteSourceFilePath);
				}
				else
				{
					filePaths.Append(", " + skippedRow.AbsoluteSourceFilePath);
				}
			}

			// Logs an empty list when every skipped row had an empty path.
			DebugWriter.WriteLine(WriterCategories.FileSync,
								  String.Format(@"The skipped rows ({0}) which are not NULL or EMPTY are: {1}", identifier,
												filePaths),5);
		}

		/// <summary>
		/// Logs the hash mode skipped file details.
		/// </summary>
		/// <param name="changeDataRetriever">
		/// The change data retriever.
		/// </param>
		/// <param name="identifier">
		/// The identifier.
		/// </param>
		public static void LogHashModeSkippedFileDetails(HashModeCachedChangeDataRetriever changeDataRetriever, string identifier)
		{
			// Same level 5 gate as classic mode, checked before any file system work.
			if (!LogLevel.Allowed(5))
			{
				return;
				// do not waste CPU cycle need now
			}

			List<HashModeFileDataRetriever> skippedRows =
				changeDataRetriever.CacheData.Values.AsParallel().Where(
					p =>
					!string.IsNullOrEmpty(p.AbsoluteSourceFilePath) &&
					(p.FileData.IsDirectory || !File.Exists(p.AbsoluteSourceFilePath))).ToList();

			var filePaths = new StringBuilder();

			foreach (var skippedRow in skippedRows)
			{
				if (filePaths.Length == 0)
				{
					filePaths.Append(skippedRow.AbsoluteSourceFilePath);
				}
				else
				{
					filePaths.Append(", " + skippedRow.AbsoluteSourceFilePath);
				}
			}

			DebugWriter.WriteLine(WriterCategories.FileSync,
								  String.Format(@"The skipped rows ({0}) which are not NULL or EMPTY are: {1}", identifier,
												filePaths),5);
		}

		#endregion
	}
}

namespace Jallavik.Sync.SyncServices
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    using Jallavik.Sync.Framework;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    /// <summary>
    /// Performs loading of FileStream objects in parallel.
    /// </summary>
    internal static class ParallelFileStreamLoader
    {
        #region Methods

        /// <summary>
        /// Loads files in parallel based upon the setting.
        /// </summary>
        /// <param name="cachedChangeDataRetriever">A reference to the ClassicCachedChangeDataRetriever instance.</param>
        internal static void LoadClassicFileStreams(ClassicCachedChangeDataRetriever cachedChangeDataRetriever)
        {
            if (!Safe.List(cachedChangeDataRetriever.CacheData.Values))
            {
                return;
            }

            // Ignore cases where the file path is empty, a folder, or does not exist locally; accessing such a "file" leads to a timeout or an exception.
            List<BaseFileDataRetriever> retrievers;

            if (cachedChangeDataRetriever.CacheData.Values.Count < 50)
            {
                foreach (ClassicFileDataRetriever retriever in cachedChangeDataRetriever.CacheData.Values)
                {
                    LoadFileStream(retriever);
                }
                return;
            }
            else
            {
                retrievers = cachedChangeDataRetriever.CacheData.Values.AsParallel().Where(p => !string.IsNullOrEmpty(p.AbsoluteSourceFilePath) && !p.FileData.IsDirectory && File.Exists(p.AbsoluteSourceFilePath)).Select(p => (BaseFileDataRetriever)p).ToList();
            }

            int skippedRetrieverCount = cachedChangeDataRetriever.CacheData.Values.Count - retrievers.Count;
            if (skippedRetrieverCount > 0)
            {
                DebugWriter.WriteLine("remfilesync", string.Format("Skipping AssignSourceStream for {0} rows as FileStream cannot be read in cases where the path is NULL/EMPTY, it is a folder, OR file does NOT exist locally.", skippedRetrieverCount));
                SkippedFileLogger.LogClassicSkippedFileDetails(cachedChangeDataRetriever, "AssignSourceStream");
            }

            LoadFileStreams(retrievers);
        }

        /// <summary>
        /// Loads files in parallel based upon the setting.
        /// </summary>
        /// <param name="cachedChangeDataRetriever">A reference to the HashModeCachedChangeDataRetriever instance.</param>
        internal static void LoadHashModeFileStreams(HashModeCachedChangeDataRetriever cachedChangeDataRetriever)
        {
            if (!Safe.List(cachedChangeDataRetriever.CacheData.Values))
            {
                return;
            }

            // Ignore cases where the file path is empty, a folder, or does not exist locally; accessing such a "file" leads to a timeout or an exception.
            List<BaseFileDataRetriever> retrievers;

            if (cachedChangeDataRetriever.CacheData.Values.Count < 50)
            {
                foreach (HashModeFileDataRetriever retriever in cachedChangeDataRetriever.CacheData.Values)
                {
                    LoadFileStream(retriever);
                }
                return;
            }
            else
            {
                retrievers = cachedChangeDataRetriever.CacheData.Values.AsParallel().Where(p => !string.IsNullOrEmpty(p.AbsoluteSourceFilePath) && !p.FileData.IsDirectory && File.Exists(p.AbsoluteSourceFilePath)).Select(p => (BaseFileDataRetriever)p).ToList();
            }

            int skippedRetrieverCount = cachedChangeDataRetriever.CacheData.Values.Count - retrievers.Count;
            if (skippedRetrieverCount > 0)
            {
                DebugWriter.WriteLine("remfilesync", string.Format("Skipping AssignSourceStream for {0} rows as FileStream cannot be read in cases where the path is NULL/EMPTY, it is a folder, OR file does NOT exist locally.", skippedRetrieverCount));
                SkippedFileLogger.LogHashModeSkippedFileDetails(cachedChangeDataRetriever, "AssignSourceStream");
            }

            LoadFileStreams(retrievers);
        }

        /// <summary>
        /// Loads the specified FileStreams.
        /// </summary>
        /// <param name="retrievers">A List of BaseFileDataRetrievers that need to have their FileStreams initialized.</param>
        private static void LoadFileStreams(List<BaseFileDataRetriever> retrievers)
        {
            if (retrievers.Count > 0)
            {
                if (retrievers.Count > 250 && CommonConfig.LoadFileStreamsInParallel())
                {
                    ForLoopParallelizer.ExecuteInParallel<BaseFileDataRetriever>(retrievers, LoadFileStream);
                }
                else
                {
                    foreach (BaseFileDataRetriever retriever in retrievers)
                    {
                        LoadFileStream(retriever);
                    }
                }

                DebugWriter.WriteLine("remfilesync", "Finished loading file streams.");
            }
            else
            {
                DebugWriter.WriteLine("filesync", "Skipping AssignSourceStream for ALL rows as NONE of the FileDataRetrievers are useable.");
            }
        }

        /// <summary>
        /// Loads the specified FileStream.
        /// </summary>
        /// <param name="dataRetriever">The BaseFileDataRetriever that needs to have its FileStream initialized.</param>
        private static void LoadFileStream(BaseFileDataRetriever dataRetriever)
        {
            try
            {
                lock (dataRetriever.FileStreamSyncLock)
                {
                    try
                    {
                        dataRetriever.FileStream = FileStreamCreator.Create(dataRetriever.AbsoluteSourceFilePath, 0);
                        DebugWriter.WriteLine("remfilesync", string.Format("Create FileStream for: {0}", dataRetriever.AbsoluteSourceFilePath), 3);
                    }
                    catch (IOException ioEx)
                    {
                        ConsoleWriter.WriteLine(ioEx);
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, "C:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.SyncService\\FileSync\\ParallelFileStreamLoader.cs", 142, dataRetriever);
                ExceptionPolicy.HandleException(ex, "Log Policy");
            }
        }
        #endregion Methods
    }
}

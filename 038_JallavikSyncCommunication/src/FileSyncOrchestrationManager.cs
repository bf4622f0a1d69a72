namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;

    using Jallavik.FileSync.Common;

    /// <summary>
    /// The orchestration managager is used to created an orchestrator configured to run a sync or restore of content.
    /// </summary>
    public class FileSyncOrchestrationManager
    {
        /// <summary>
        /// Creates a BaseEkFileSyncOrchestrator
        /// Based on the following rule:
        /// if (FileSyncHashMode on)
        /// { 
        ///  create a EkHashModeFileSyncOrchestrator instance for runnign esync
        /// }
        /// else
        /// { 
        ///  create a EkClassicFileSyncOrchestrator instance for runnign classic file sync
        /// }
        /// </summary>
        /// <returns></returns>
        public static BaseEkFileSyncOrchestrator CreateOrchestrator()
        {
            // The same hash-mode setting also picks hash detection inside the classic
            // orchestrator. When it is on, this factory never returns the classic one.
            if (CommonConfig.EnableFileSyncHashMode())
            {
                return new EkHashModeFileSyncOrchestrator();
            }
            else
            {
                return new EkClassicFileSyncOrchestrator();
            }
        }
        /// <summary>
        /// Defines the common delimited extensions to exclude from file syncs inside the workarea.
        /// </summary>
        /// <returns>A list of common file search extensions to be excluded.</returns>
        public static List<string> GetWorkareaFileSyncDefaultExcludedExtensions()
        {
            // Split on commas only, so entries must not contain spaces. Each call returns a new
            // list, so callers may change it freely.
            String wlist = "*.tellara,*.svn,*.tekt,*._svn";
            return new List<string>(wlist.Split(','));
        }

        /// <summary>
        /// Defines the common delimited folder names to exclude from file syncs inside the workarea.
        /// </summary>
        /// <returns>A list of common folder names to be excluded.</returns>
        public static List<string> GetWorkareaFileSyncDefaultExcludedFolders()
        {
            // These are bare folder names, not paths. Each call returns a new list that callers
            // may change.
            string wlist = "ewebeditpro,help,explorer,ewebdiff,documents,foundation,resources,sync,obj";
            return new List<string>(wlist.Split(','));
        }
    }
}

/*
 * Carries four state and cache files over from the Windows system directory, where their names
 * hold the host name and a ".SYSTEM" part. They go to a "cache" folder beside the executing
 * assembly, under names without that part. A file is copied only when the new copy is missing or
 * has an older last-write time, and the old files are left in place. Any exception is logged and
 * stops the remaining copies.
 */
using Jallavik.FileSync.Common;
using System;
using System.Net;
using System.IO;
using System.Reflection;

namespace Jallavik.WindowsServices.Core
{
    internal static class StateFileMigrator
    {
        internal static void MigrateFiles()
        {
            try
            {
                string sysPath = Environment.SystemDirectory + "\\";
                string hostName = Dns.GetHostName();
                string oldSyncStateFile = sysPath + hostName + ".SYSTEM.SyncState.critical";
                string oldEWSStateFile = sysPath + hostName + ".SYSTEM.EWSState.critical";
                string oldSyncCacheFile = sysPath + hostName + ".SYSTEM.jallavik_intern_ceip_nospam.cache";
                string oldEWSCacheFile = sysPath + hostName + ".SYSTEM.jallavik.intern.ceip.nospam.cache";

                // The cache folder is not created here. File.Copy fails if it is absent, and the
                // catch below then ends the migration.
                string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\cache\\";

                string newSyncStateFile = path + hostName + ".SyncState.critical";
                string newEWSStateFile = path + hostName + ".EWSState.critical";
                string newSyncCacheFile = path + hostName + ".jallavik_intern_ceip_nospam.cache";
                string newEWSCacheFile = path + hostName + ".jallavik.intern.ceip.nospam.cache";

                MigrateOldFile(oldSyncStateFile, newSyncStateFile);
                MigrateOldFile(oldEWSStateFile, newEWSStateFile);
                MigrateOldFile(oldSyncCacheFile, newSyncCacheFile);
                MigrateOldFile(oldEWSCacheFile, newEWSCacheFile);
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
            }
        }

        /// <summary>
        /// Copies with overwrite only when the old file is strictly newer by UTC last-write time.
        /// With equal timestamps the new file is kept, and the old file is never deleted.
        /// </summary>
        private static void MigrateOldFile(string oldFileName, string newFileName)
        {
            if (File.Exists(oldFileName))
            {
                if (File.Exists(newFileName))
                {
                    FileInfo newFileInfo = new FileInfo(newFileName);
                    FileInfo oldFileInfo = new FileInfo(oldFileName);

                    if (oldFileInfo.LastWriteTimeUtc > newFileInfo.LastWriteTimeUtc)
                    {
                        File.Copy(oldFileName, newFileName, true);
                        ConsoleWriter.WriteLine("startup", oldFileName + " is newer. Copied.");
                    }
                }
                else
                {
                    File.Copy(oldFileName, newFileName, true);
                    ConsoleWriter.WriteLine("startup", oldFileName + " exists, new one doesn't. Copied.");
                }
            }
            else
            {
                // A missing old file is only logged, so repeated runs after cleanup are harmless
                // no-ops.
                ConsoleWriter.WriteLine("startup", oldFileName + " does not exist. Skipping.");
            }
        }
    }
}

/*
 * Checks two pieces of service startup. One is the rule, built from the installer flags, that
 * decides whether the service can be fully functional. The other is the temp file cleaner's
 * removal of files that have been neither written nor read for 30 days. The flags are static, so
 * each case resets them afterwards.
 */
using System;
using System.IO;
using System.Threading;
using Jallavik.WindowsServices.Core;
using Xunit;

namespace Jallavik.WindowsServices.Core.Tests
{
    public class StartupAndCleanupTests
    {
        /// <summary>Only a new installation's start by the installer (installer flag, no upgrade flag) leaves the service not fully functional.</summary>
        [Theory]
        [InlineData(false, false, true)]
        [InlineData(true, false, false)]
        [InlineData(true, true, true)]
        [InlineData(false, true, true)]
        public void InstallerFlagsDecideWhetherTheServiceIsFullyFunctional(bool installer, bool upgrade, bool expected)
        {
            // Static state shared with every other test, so the finally block puts both flags back
            // to false.
            EWSStartupHelper.InstallerFlagDetected = installer;
            EWSStartupHelper.InstallerUpgradeFlagDetected = upgrade;
            try
            {
                Assert.Equal(expected, EWSStartupHelper.CanEWSBeFullyFunctional());
            }
            finally
            {
                EWSStartupHelper.InstallerFlagDetected = false;
                EWSStartupHelper.InstallerUpgradeFlagDetected = false;
            }
        }

        /// <summary>
        /// The daily cleaning of the system temp folder (here, with no Windows folder, "\temp\")
        /// removes the files neither written nor read for 30 days, and keeps the others.
        /// </summary>
        [Fact]
        public void TempFileCleanerRemovesOnlyFilesUntouchedFor30Days()
        {
            // Where there is no Windows folder, GetFolderPath returns an empty string, and the
            // path becomes "\temp\".
            string temp = Environment.GetFolderPath(Environment.SpecialFolder.Windows) + "\\temp\\";
            // Records whether the test made the temp folder, so cleanup removes either the whole
            // folder or only its own subfolder.
            bool created = !Directory.Exists(temp);
            string folder = Path.Combine(Directory.CreateDirectory(temp).FullName, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string old = Path.Combine(folder, "old.tmp"), read = Path.Combine(folder, "read.tmp"), recent = Path.Combine(folder, "recent.tmp");
            foreach (string file in new[] { old, read, recent })
            {
                File.WriteAllText(file, "x");
            }
            // old.tmp is 40 days old in both write and access time; read.tmp is old only in write
            // time, because writing it just now left its access time recent.
            File.SetLastWriteTime(old, DateTime.Now.AddDays(-40));
            File.SetLastAccessTime(old, DateTime.Now.AddDays(-40));
            File.SetLastWriteTime(read, DateTime.Now.AddDays(-40));
            try
            {
                using (var cleaner = new TempFileCleaner())
                {
                    // Runs the cleaner up to 100 times, 50 ms apart (about 5 seconds), and stops
                    // early once old.tmp is gone.
                    for (int i = 0; i < 100 && File.Exists(old); i++)
                    {
                        cleaner.ExecuteOperation();
                        Thread.Sleep(50);
                    }
                }
                Assert.False(File.Exists(old));
                Assert.True(File.Exists(read));
                Assert.True(File.Exists(recent));
            }
            finally
            {
                Directory.Delete(created ? temp : folder, true);
            }
        }
    }
}

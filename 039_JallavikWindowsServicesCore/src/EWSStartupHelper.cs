/*
 * Holds process-wide static flags about installer state and answers two startup questions from
 * them and from the file system. CanEWSBeFullyFunctional combines the installer and upgrade flags.
 * CertificatesInEwsFolder checks whether any .cer file sits beside the executing assembly and logs
 * the reason when it finds none. The flags start false and change only through the internal
 * properties.
 */
using Jallavik.DbSync.Service;
using Jallavik.FileSync.Common;
using System.IO;
using System.Reflection;
using System.Security.Principal;
using Jallavik.Sync.SyncServices;

namespace Jallavik.WindowsServices.Core
{
    internal static class EWSStartupHelper
    {
        private static bool _installerFlagDetected = false;
        private static bool _installerUpgradeFlagDetected = false;

        private static bool _iConfigurationHandlerInitialized = false;

        /// <summary>
        /// Returns false only when the installer flag is set without the upgrade flag. For example,
        /// installer true and upgrade false gives false, while both true, both false, or only
        /// upgrade true all give true.
        /// </summary>
        internal static bool CanEWSBeFullyFunctional()
        {
            if (_installerFlagDetected == false && _installerUpgradeFlagDetected == false)
            {
                return true;
            }
            else if (_installerFlagDetected == true && _installerUpgradeFlagDetected == false)
            {
                return false;
            }
            else if (_installerFlagDetected == true && _installerUpgradeFlagDetected == true)
            {
                return true;
            }
            return true;
        }

        internal static bool CertificatesInEwsFolder()
        {
            // Folder of the executing assembly with a trailing backslash appended; the variable
            // name does not reflect this.
            string loggingLoc = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\";
            if (Directory.Exists(loggingLoc))
            {
                DirectoryInfo di = new DirectoryInfo(loggingLoc);
                // The pattern matches only files directly in that folder, not in subfolders.
                FileInfo[] fileInfos = di.GetFiles("*.cer");
                if (fileInfos == null || fileInfos.Length == 0)
                {
                    ConsoleWriter.WriteLine("startup", "No certificate files were found in the EWS root folder.");
                    return false;
                }
                return true;
            }
            else
            {
                ConsoleWriter.WriteLine("startup", string.Format("{0} folder does not exist.", loggingLoc));
                return false;
            }
        }

        #region Properties

        internal static bool InstallerFlagDetected
        {
            get { return _installerFlagDetected; }
            set { _installerFlagDetected = value; }
        }
        internal static bool InstallerUpgradeFlagDetected
        {
            get { return _installerUpgradeFlagDetected; }
            set { _installerUpgradeFlagDetected = value; }
        }
        /// <summary>
        /// Not read anywhere in this class; it only stores what callers set.
        /// </summary>
        internal static bool IConfigurationHandlerInitialized
        {
            get { return _iConfigurationHandlerInitialized; }
            set { _iConfigurationHandlerInitialized = value; }
        }
        #endregion
    }
}

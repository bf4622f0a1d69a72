/*
 * Resolves the fixed folder and file locations that the cloud packaging code copies from, reading
 * them once from the machine registry and the application config. The static constructor fills
 * four readonly fields, and each property then builds its path by string concatenation onto one of
 * them: install-folder properties use _path, cloud properties use _cloudPath, and the service
 * location uses _jallavikPath. Most of the folder paths returned end in a backslash, so callers
 * can append a file or folder name directly.
 */
using System.Linq;
using Microsoft.Win32;
using System;
using System.Web.Hosting;
using System.IO;
using System.Configuration;

namespace Jallavik.Cloud.Azure.Installer
{
    public static class PathInfo
    {
        /// <summary>
        /// Used both as the folder name under the registry base path and as the file name stem of
        /// the management certificate files.
        /// </summary>
        private const string InstallBasePath = "JallavikCloud";
        private static readonly string _path;
        private static readonly string _jallavikPath;
        private static readonly string _cloudPath;
        private static readonly string _azureSdkBinPath;

        /// <summary>
        /// Runs once, before the first access to any member, so every property sees the same base
        /// values for the life of the process.
        /// </summary>
        static PathInfo()
        {
            _path = string.Empty;
            _jallavikPath = string.Empty;
            _cloudPath = string.Empty;
            _azureSdkBinPath = string.Empty;

            string registryPath = "SOFTWARE\\Jallavik\\CMS400\\9.1";
            // On a 64-bit system the key is read under Wow6432Node, where the registry keeps
            // entries written by 32-bit programs.
            if (Environment.Is64BitOperatingSystem)
            {
                registryPath = "SOFTWARE\\Wow6432Node\\Jallavik\\CMS400\\9.1";
            }

            RegistryKey regKey = Registry.LocalMachine;
            // OpenSubKey with a single argument opens the key read-only.
            regKey = regKey.OpenSubKey(registryPath);

            // Convert.ToString turns a missing (null) value into an empty string, so a missing
            // value yields paths such as "\bin\" with no drive or root.
            _path = Convert.ToString(regKey.GetValue("CMSInstallPath"));
            _jallavikPath = Convert.ToString(regKey.GetValue("JallavikPath"));
            // With JallavikPath "C:\G", this is "C:\G\JallavikCloud".
            _cloudPath = _jallavikPath + "\\" + InstallBasePath;
            // AppSettings returns null when the key is absent; the package builder checks for null
            // or empty before it writes a PATH line.
            _azureSdkBinPath = ConfigurationManager.AppSettings["AzureSdkBinPath"];

        }



        //MinContent Path
        public static string MinContent
        {
            get
            {
                return _path + "\\startersites\\cms400min\\content\\";
            }

        }

        //Common Files
        public static string CommonFiles
        {
            get
            {
                return _path + "\\CommonFiles\\";
            }
        }

        //Workarea Files
        public static string WorkArea
        {
            get
            {
                return _path + "\\workarea\\";
            }
        }

        //asset management Path
        public static string AssetManagement
        {
            get
            {
                return _path + "\\AssetManagement\\";
            }
        }


        // SQL Script path
        public static string DatabaseScriptPath
        {
            get
            {
                return _path + "\\Utilities\\SiteSetup\\database\\";
            }
        }

        // Database Files path
        public static string DatabaseMinDataPath
        {
            get
            {
                return _path + "\\startersites\\cms400min\\Setup\\database\\";
            }
        }

        // Jallavik Bin files
        public static string Bin
        {
            get
            {
                return _path + "\\bin\\";
            }
        }

        // Azure Web Assembly files
        public static string AzureWebAssembly
        {
            get
            {
                return _cloudPath + "\\bin\\web\\";
            }
        }

        // Azure Worker Assembly Files
        public static string AzureWorkerAssembly
        {
            get
            {
                return _cloudPath + "\\bin\\worker\\";
            }
        }

        // Azure Shared Assembly Files
        public static string AzureSharedAssembly
        {
            get
            {
                return _cloudPath + "\\bin\\shared\\";
            }
        }

        public static string AzureReferenceBin
        {
            get
            {
                return _cloudPath + "\\bin\\ms\\2.0.0.0\\";
            }
        }


        public static string AzureSdkBinPath
        {
            get
            {
                return _azureSdkBinPath;
            }
        }

        /// <summary>
        /// returns the path of the reference folder path containing the assembly from Amazon (used for .NET 2.0)
        /// </summary>
        public static string AmazonReferenceBin
        {
            get
            {
                return _cloudPath + "\\bin\\amazon\\";
            }
        }

        // config files
        public static string AzureConfig
        {
            get { return _cloudPath + "\\config\\"; }
        }

        public static string CertPath
        {
            get { return _cloudPath + "\\mgtcert\\"; }
        }

        public static string Cert_Pfx_File
        {
            // This resolves to the mgtcert folder plus "JallavikCloud.pfx"; the .cer file below
            // follows the same pattern.
            get { return _cloudPath + "\\mgtcert\\" + PathInfo.InstallBasePath + ".pfx"; }
        }

        public static string Cert_Cer_File
        {
            get { return _cloudPath + "\\mgtcert\\" + PathInfo.InstallBasePath + ".cer"; }
        }

        /// <summary>
        /// Unlike the folder properties above, this path has no trailing backslash, so callers must
        /// add one before a file name.
        /// </summary>
        public static string SyncCertPath
        {
            get
            {
                return _path + "\\Utilities\\SOFTWARE\\SecurityConfigurator";
            }
        }

        /// <summary>
        /// Read from the hosting environment on each access instead of being cached by the static
        /// constructor.
        /// </summary>
        public static string ApplicationPhysicalPath
        {
            get { return HostingEnvironment.ApplicationPhysicalPath; }
        }

        /// <summary>
        /// Just to get Service Name in configuration.
        /// </summary>
        public static string ServiceLocation
        {
            // Built from the registry base path, not from the install path or the cloud path.
            get { return _jallavikPath + "\\JallavikWindowsService40\\"; }
        }
    }
}

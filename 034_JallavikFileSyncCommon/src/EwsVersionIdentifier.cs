/*
 * Builds an identifier once per process from the newest last-write time among the .dll and .exe
 * files beside the executing assembly. It caches the result in a static field, so later calls
 * return it without touching the disk. If the folder is missing or holds none of those files, a
 * fixed string is cached and returned instead.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Jallavik.FileSync.Common
{
    public static class EwsVersionIdentifier
    {
        static string _cachedVersionIdentifier = null;

        /// <summary>
        /// Resolved once at type initialization, with a trailing backslash.
        /// </summary>
        private static string _applicationPath = Path.GetDirectoryName(@Assembly.GetExecutingAssembly().Location) + "\\";

        public static string GetIdentifier()
        {
            if (!string.IsNullOrEmpty(_cachedVersionIdentifier))
            {
                return _cachedVersionIdentifier;
            }

            if (!Directory.Exists(_applicationPath))
            {
                _cachedVersionIdentifier = "DNF+27D8941DEFD0+PHX9.0+05132013+";
                return _cachedVersionIdentifier;
            }

            var latestFile = new List<FileInfo>();
            var files = new DirectoryInfo(_applicationPath).GetFiles("*.dll", SearchOption.TopDirectoryOnly);
            if (files != null && files.Length > 0)
            {
                latestFile.AddRange(files);
            }

            files = new DirectoryInfo(_applicationPath).GetFiles("*.exe", SearchOption.TopDirectoryOnly);
            if (files != null && files.Length > 0)
            {
                latestFile.AddRange(files);
            }

            if (latestFile.Count == 0)
            {
                _cachedVersionIdentifier = "NFF+27D8941DEFD0+PHX9.0+05132013+";
                return _cachedVersionIdentifier;
            }

            // The newest LastWriteTime of all listed files is used. Its time part is the culture's
            // long time with colons and spaces replaced by dots, so a time shown as "2:05:09 PM"
            // becomes "2.05.09.PM".
            var datetime = latestFile.OrderByDescending(p => p.LastWriteTime).Select(p => p.LastWriteTime).FirstOrDefault();
            _cachedVersionIdentifier = "VI+27D8941DEFD0+PHX9.0+" + datetime.ToString("MMddyyyy") + "+" + datetime.ToLongTimeString().Replace(":", ".").Replace(" ", ".");
            return _cachedVersionIdentifier;
        }
    }
}

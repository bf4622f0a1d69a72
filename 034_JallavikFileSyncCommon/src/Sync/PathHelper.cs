using System;
using System.IO;

namespace Jallavik.FileSync.Common.Sync
{
    public static class PathHelper
    {
        /// <summary>
        /// Relative paths resolve against the application base directory, not the current working
        /// directory. Rooted paths are returned unchanged.
        /// </summary>
        public static string LocateServerPath(string path)
        {
            //First assume that path is the full path 
            if (!Path.IsPathRooted(path))
            {
                //If it is not rooted, just combine the base path with the configured path
                path = Path.Combine(AppDomain.CurrentDomain.SetupInformation.ApplicationBase, path);
            }
            return path;
        }
    }
}

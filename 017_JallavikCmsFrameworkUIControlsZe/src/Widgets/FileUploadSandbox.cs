/*
 * Resolves a configured path against the application base directory and creates the directory on
 * first use.
 */
using System;
using System.IO;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class FileUploadSandbox
    {
        private readonly string _relativePath;

        public FileUploadSandbox(string relativePath)
        {
            this._relativePath = relativePath;
        }

        public string UploadDirectoryPath
        {
            get
            {
                // The path is recomputed and checked on every read, and a null or empty path
                // always throws.
                if (string.IsNullOrEmpty(_relativePath)) throw new System.ArgumentException("Invalid Path");
                // A leading "~/" or "~\" is stripped before combining, so "~/Uploads" and
                // "Uploads" both resolve to the base directory plus "Uploads".
                string sandboxPath = _relativePath.StartsWith(@"~\") || _relativePath.StartsWith(@"~/") ? 
                    System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _relativePath.Substring(2)) : 
                    System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _relativePath);

                if (!Directory.Exists(sandboxPath))
                {
                    try
                    {
                        Directory.CreateDirectory(sandboxPath);
                    }
                    catch (Exception ex)
                    {
                        // Creation failures are rethrown with this message, and the original
                        // exception is kept as the inner exception.
                        throw new Exception("An error occurred while trying to create a directory on disk for storing your uploaded files. " +
                            "Make sure that you have set the app setting 'SandboxPath' in web.config appropriately, and that the sandbox path has the appropriate permissions.", ex);
                    }
                }

                return sandboxPath;
            }
        }
    }
}

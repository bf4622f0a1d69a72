/*
 * Shortens long file names for display, keeping the extension and marking the cut with an
 * asterisk.
 */
using System;
using System.IO;

namespace Jallavik.WindowsServices.Core
{
    public static class StringDisplayHelper
    {
        public static string GetDisplayString(string fileName, int maxLength = 35)
        {
            string extension = Path.GetExtension(fileName);

            if (fileName.Length > maxLength)
            {
                // Example: with maxLength 10, "abcdefghijkl.txt" keeps 6 characters and becomes
                // "abcdef*.txt".
                fileName = fileName.Substring(0, Math.Max(0, maxLength - extension.Length));
                fileName = fileName + "*" + extension;
            }

            return fileName;
        }
    }
}

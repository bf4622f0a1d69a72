using System;
using System.Text.RegularExpressions;

namespace Jallavik.Cloud
{
    /// <summary>
    /// The search pattern of the blob directories' GetFiles (S3 and Azure): '*' stands for any
    /// run of characters, '?' for one, and case is ignored.
    /// </summary>
    internal static class BlobSearchPattern
    {
        /// <summary>
        /// Whether the blob's file name (its name after the last '/') matches searchPattern; an
        /// empty pattern, "*" and "*.*" match every name.
        /// </summary>
        internal static bool Matches(string blobName, string searchPattern)
        {
            string fileName = blobName.Substring(blobName.LastIndexOf('/') + 1);
            if (String.IsNullOrEmpty(searchPattern) || searchPattern == "*" || searchPattern == "*.*")
                return true;
            var regex = "^" + Regex.Escape(searchPattern).Replace("\\*", ".*").Replace("\\?", ".") + "$";
            return Regex.IsMatch(fileName, regex, RegexOptions.IgnoreCase);
        }
    }
}

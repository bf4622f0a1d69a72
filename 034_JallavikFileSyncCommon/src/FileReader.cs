/*
 * Reads text files either as a list of lines, optionally filtered, or as one byte array.
 * GetFileContents treats lines containing the marker |error| as error entries that may be followed
 * by untagged continuation lines; when filters are given it keeps only matching lines plus those
 * continuation lines, and prefixes each kept line with the file name and '>'.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace Jallavik.FileSync.Common
{
    public static class FileReader
    {
        /// <summary>
        /// Returns null when the file does not exist and an empty list for an empty file. Filters
        /// are matched case-insensitively as substrings after trimming, and a line is kept when any
        /// one of them occurs in it.
        /// </summary>
        public static List<string> GetFileContents(string strFilePath, List<string> filters = null)
        {
            TextReader objNewTextReader = null;
            List<string> results = new List<string>();
            try
            {
                if (File.Exists(strFilePath))
                {
                    if (filters != null)
                    {
                        filters = filters.Select(p => p.ToLower().Trim()).ToList();
                    }

                    lock (strFilePath)
                    {
                        string strFileName = Path.GetFileName(strFilePath);
                        objNewTextReader = File.OpenText(strFilePath);
                        string line = null;
                        bool IsAnErrorContent = false;
                        string errorCode = null;
                        while (objNewTextReader.Peek() != -1)
                        {
                            line = objNewTextReader.ReadLine();

                            if (IsAnErrorContent) //The last line was an Error, any content after the error is appended to the error, till we find the next time stamp.
                            {
                                results.Add(filters == null ? line : strFileName + ">" + line);
                                IsAnErrorContent = false;
                                continue;
                            }

                            // While an error code is pending, every line that does not contain it
                            // is kept whatever the filters say; the first line that does contain
                            // it clears the code and is then handled like any other line.
                            if (errorCode != null)
                            {
                                if (line.ToLower().IndexOf(errorCode) == -1) //It must be a previous error
                                {
                                    results.Add(filters == null ? line : strFileName + ">" + line);
                                    IsAnErrorContent = false;
                                    continue;
                                }
                                else
                                {
                                    errorCode = null;
                                }
                            }

                            // A tagged line sets IsAnErrorContent, so the following line is kept
                            // unconditionally as its continuation before the error code check
                            // resumes.
                            IsAnErrorContent = line.ToLower().IndexOf("|error|") > -1;
                            if (IsAnErrorContent)
                            {
                                // The text before the first space becomes the error code,
                                // lowercased: for "T7 |ERROR| disk full" the code is "t7". A line
                                // starting with a space yields no code.
                                int index = line.ToLower().IndexOf(" ");
                                if (index > 0)
                                {
                                    errorCode = line.ToLower().Substring(0, index);
                                }
                            }
                            else
                            {
                                errorCode = null;
                            }

                            // Without filters every line is kept unprefixed, so the error tracking
                            // above changes nothing in the result.
                            if (filters == null)
                            {
                                results.Add(line);
                            }
                            else
                            {
                                int filterCountMatched = filters.Where(p => line.ToLower().IndexOf(p) > -1).Count();
                                if (filterCountMatched > 0)
                                {
                                    results.Add(strFileName + ">" + line);
                                }
                            }
                        }
                    }
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                if (objNewTextReader != null)
                {
                    objNewTextReader.Close();
                    objNewTextReader = null;
                }
            }
            return results;
        }
        /// <summary>
        /// Reads the whole file in one call, with the length taken from a separate FileInfo and
        /// cast to int; FileShare.ReadWrite lets the file stay open for writing elsewhere.
        /// </summary>
        public static byte[] GetFileContentsAsByteArray(string fileName)
        {
            byte[] byteArray = null;
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (BinaryReader br = new BinaryReader(fs))
                {
                    try
                    {
                        long numBytes = new FileInfo(fileName).Length;
                        byteArray = br.ReadBytes((int)numBytes);
                    }
                    finally
                    {
                        br.Close();
                        fs.Close();
                    }
                }
            }
            return byteArray;
        }
    }
}

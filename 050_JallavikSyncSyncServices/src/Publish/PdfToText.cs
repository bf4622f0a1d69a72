/*
 * Extracts the text of a PDF file by one of two routes, chosen by whether the operating system is
 * 64-bit. On a 32-bit system it runs a helper executable that sits next to this assembly and
 * captures what the helper writes to standard output. On a 64-bit system it reads the text through
 * a FilterReader. GetSummaryForFile returns that text. Each route logs its own failures as
 * warnings, and the caller then gets an empty string or whatever text was captured.
 */
using System;
using Jallavik.Sync.Entities;
using System.Diagnostics;
using ExtractPdfText;
using System.IO;
using System.Reflection;
using Jallavik.FileSync.Common;
using System.Text.RegularExpressions;

namespace Jallavik.Sync.SyncServices.Publish
{
    public class PdfToText
    {
        private static string binDirectory = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);

        /// <summary>
        /// ExtractText
        /// </summary>
        public string ExtractText(string inputFileName)
        {
            try
            {
                GetSummaryForFile(inputFileName);
            }
            catch
            { }
            return ""; 
        }

        /// <summary>
        /// GetSummaryForFile
        /// </summary>
        public string GetSummaryForFile(string inputFileName)
        {
            try
            {
                return GenerateTextFile(inputFileName);
            }
            catch
            { }
            return "";
        }

        /// <summary>
        /// GenerateTextFile
        /// </summary>
        private string GenerateTextFile(string inputFileName)
        {
            string contents = string.Empty;

            if (!DetermineOSType.IsOS64Bit())
            {
                Process p = new Process();

                // When CodeBase is a file URI, the directory string starts with the six characters
                // file:\, and removing them leaves a plain path. The static field is overwritten,
                // so later calls skip this step.
                if (binDirectory.StartsWith("file:\\"))
                    binDirectory = binDirectory.Substring(6);

                p.StartInfo.FileName = binDirectory + System.IO.Path.DirectorySeparatorChar + "Jallavik.ASM.ExtractPdfText.exe";
                // The path is quoted so that a name with spaces arrives as one argument.
                p.StartInfo.Arguments = "\"" + inputFileName + "\"";
                p.StartInfo.CreateNoWindow = true;
                p.StartInfo.UseShellExecute = false;
                p.StartInfo.LoadUserProfile = true;
                p.StartInfo.RedirectStandardOutput = true;

                try
                {
                    p.Start();
                    p.Refresh();

                    // Output is read to the end before waiting, so the helper cannot stall on a
                    // full output pipe. The wait is then capped at 500000 ms, which is 500
                    // seconds.
                    contents = p.StandardOutput.ReadToEnd();

                    p.WaitForExit(500000);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine("warning", e.ToString(), inputFileName);
                }
                finally
                {
                    p.Close();
                    p.Dispose();
                }
            }
            else
            {
                try
                {
                    TextReader filterReader = new FilterReader(inputFileName);

                    using (filterReader)
                    {
                        contents = Regex.Replace(filterReader.ReadToEnd(), @"", "");
                        filterReader.Close();
                    }
                    filterReader = null;
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine("warning", e.ToString(), inputFileName);
                }
            }

            return contents;
        }
    }
}

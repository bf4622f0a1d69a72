using System;
using System.Web;
using System.IO;
using System.Text.RegularExpressions;
using Jallavik.ASM.AssetConfig.Utilities;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

namespace Jallavik.Sync.SyncServices.Publish
{
	/// <summary>
	/// Summary description for FileToText.
	/// A wrapper class for our Document Text extractors.
	/// </summary>
	public class FileToText
	{
		/// ExtractText(string inputFileName, string outputFileName)
		///		inputFileName	: The name of the input 'idx' file
		///		outputFileName	: The name of the output file
		public string ExtractText(string inputFileName, string outputFileName)
		{
			try
			{
				/** Try and open the file for read access to ensure it's ready for use, 
				 * most of the time this will return immediately with success, but there
				 * is a small chance that the document is currently in use, which will
				 * throw an exception. This is handled.
				 */
				FileUtils.TryOpenRead(inputFileName);

				if (DefaultParser.IsParseable(inputFileName))
				{
					String extractedText = DefaultParser.Extract(inputFileName);

					/** This regular expression removes all characters which are
					 * not XML-valid ASCII characters.
					 */
					extractedText = System.Text.RegularExpressions.Regex.Replace(extractedText, "[^\x0009\x000A\x000D\x0020-\u1fff\ue000-\ufffd\u10000-\u10ffff]", "");

					/** Create a StreamWriter file and write out the extracted text. */
					using (StreamWriter sw = new System.IO.StreamWriter(outputFileName, true, System.Text.Encoding.Unicode))
					{
						sw.Write(extractedText);
					}
				}
			}
			catch (Exception exception)
			{
				if (ExceptionPolicy.HandleException(exception, "Log Policy"))
				{
					throw;
				}
			}
			return "";
		}

		/// GetSummaryForFile(inputFileName)
		///		inputFileName	: The name of the input file
		///		Return			: A summary for the file
		public string GetSummaryForFile(string inputFileName)
		{
			try
			{
				/* Try and open the file for read access to ensure it's ready for use, 
				 * most of the time this will return immediately with success, but there
				 * is a small chance that the document is currently in use, which will
				 * throw an exception. 
				 */
				FileUtils.TryOpenRead(inputFileName);
				// This is handled.
				return System.Text.RegularExpressions.Regex.Replace(DefaultParser.Extract(inputFileName), "", " ");
			}
			catch (Exception exception)
			{
				if (ExceptionPolicy.HandleException(exception, "Log Policy"))
				{
					throw;
				}
			}
			return "";
		}
	}
}

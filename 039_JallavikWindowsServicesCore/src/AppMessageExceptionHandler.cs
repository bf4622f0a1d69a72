using System;
using System.Collections.Specialized;
using Jallavik.FileSync.Common;
using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.Configuration;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace Jallavik.WindowsServices.Core
{
	/// <summary>
	/// AppMessageExceptionHandler allows exceptions to be free-formatted
	///		using a different exception formatter. 
	///		
	///   Reference TextExceptionFormatter
	/// </summary>
	[ConfigurationElementType(typeof(CustomHandlerData))]
	public class AppMessageExceptionHandler : IExceptionHandler
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AppMessageExceptionHandler"/> class.
		/// </summary>
		/// <param name="ignore"></param>
		public AppMessageExceptionHandler(NameValueCollection ignore)
		{
			// this simple hander doesn't do anything with the configuration info
		}
		/// <summary>
		/// Handles the exception.
		/// </summary>
		/// <param name="exception">The exception.</param>
		/// <param name="handlingInstanceId">The handling instance id.</param>
		/// <returns></returns>
		public Exception HandleException(Exception exception, Guid handlingInstanceId)
		{
			// Logging happens before the exception is returned, so the event log entry is written
			// whatever the policy then does with the returned exception.
			ShowThreadExceptionDialog(exception);
			// The same instance is handed back unchanged, so any rethrow or wrapping the policy
			// configures applies to the original exception.
			return exception;
		}
		#region Private
		/// <summary>
		/// Shows the thread exception dialog.
		/// </summary>
		/// <param name="ex">The ex.</param>
		private void ShowThreadExceptionDialog(Exception ex)
		{
			var message =
				"The following exception was caught by the Jallavik Windows Services Global Exception Handler:" +
				Environment.NewLine + Environment.NewLine;

			var sb = new StringBuilder();
			var writer = new StringWriter(sb);

			// Stack traces are left out because AppTextExceptionFormatter overrides
			// WriteStackTrace, so the event log entry holds only type, message and the remaining
			// formatter output.
			var formatter = new AppTextExceptionFormatter(writer, ex);
			formatter.Format();

			// The header stays first and the formatted text follows it, so every entry starts with
			// the same fixed line.
			message += sb.ToString();

			JallavikL4EventLogger.Logger.WriteEntry(message, EventLogEntryType.Error);
		}
		#endregion
	}
}

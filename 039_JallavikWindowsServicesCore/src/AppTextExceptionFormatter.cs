using System;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using System.IO;

namespace Jallavik.WindowsServices.Core
{
	/// <summary>
	/// Text formatting for application messaging
	/// </summary>
	public class AppTextExceptionFormatter : TextExceptionFormatter
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AppTextExceptionFormatter"/> class.
		/// </summary>
		/// <param name="writer">The writer.</param>
		/// <param name="exception">The exception.</param>
		public AppTextExceptionFormatter(TextWriter writer, Exception exception)
			: base(writer, exception)
		{
		}
		/// <summary>
		/// Writes the stack trace.
		/// </summary>
		/// <param name="stackTrace">The stack trace.</param>
		protected override void WriteStackTrace(string stackTrace)
		{
			// do nothing - thats the point
		}
		/// <summary>
		/// Writes the type of the exception.
		/// </summary>
		/// <param name="exceptionType">Type of the exception.</param>
		protected override void WriteExceptionType(Type exceptionType)
		{
			// Keeps the type line at the same indentation the base formatter uses for the other
			// fields of the same exception.
			Indent();
			// Full name including namespace, so exceptions with the same short name stay
			// distinguishable in the log.
			Writer.WriteLine("Type : {0}", exceptionType.FullName);
		}
	}
}

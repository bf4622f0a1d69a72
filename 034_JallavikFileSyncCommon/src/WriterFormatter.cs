/*
 * Builds one log line from a message, joining these parts with pipes: UTC time, managed thread id,
 * version identifier, host name, user name, category, the caller description from LogInfoHelper,
 * source line number and message. When asked, it also appends the chain of calling method names.
 * The stack walk here and the one in LogInfoHelper skip the same logging types, so they agree on
 * the caller.
 */
using System;
using System.Web;
using System.Diagnostics;
using Jallavik.WindowsServices.Common;
using Jallavik.FileSync.Common;
using System.Text;

namespace Jallavik.FileSync.Common
{
    public static class WriterFormatter
    {
        public static string FormatMessage(string message, bool addCallStack, string category, int sourceLineNumber, object[] parameterValues = null)
        {
            try
            {
                if (string.IsNullOrEmpty(message))
                {
                    // A null message and category become empty strings before formatting, so the
                    // fields keep their positions.
                    message = "";
                }
                if (string.IsNullOrEmpty(category))
                {
                    category = "";
                }

                // parameterValues reach LogInfoHelper only through this call. Non-scalar values
                // are stored there and appear in the line only as a GUID.
                string methodInfo = LogInfoHelper.GetCallingMethodInfo(parameterValues);

                if (addCallStack)
                {
                    StackTrace stackTrace = new StackTrace();
                    var frames = stackTrace.GetFrames();
                    StringBuilder sbCallStack = new StringBuilder();
                    // Frames come innermost first, so the chain reads from the caller outward, for
                    // example Run > Execute > Main.
                    foreach (StackFrame frame in frames)
                    {
                        // Each null check comes before the DeclaringType tests that depend on it.
                        if (frame == null ||
                            frame.GetMethod() == null ||
                            frame.GetMethod().DeclaringType == null ||
                            frame.GetMethod().DeclaringType.Equals(typeof(LogInfoHelper)) ||
                            frame.GetMethod().DeclaringType.Equals(typeof(WriterFormatter)) ||
                            frame.GetMethod().DeclaringType.Equals(typeof(ConsoleWriter)) ||
                            frame.GetMethod().DeclaringType.Equals(typeof(DebugWriter)) ||
                            frame.GetMethod().DeclaringType.Equals(typeof(NonVerboseWriter))
                            )
                        {
                            continue;
                        }
                        if (sbCallStack.Length == 0)
                        {
                            sbCallStack.Append(frame.GetMethod().Name);
                        }
                        else
                        {
                            sbCallStack.Append(" > " + frame.GetMethod().Name);
                        }
                    }
                    // The time is UTC but formatted with the current culture, so its text layout
                    // follows the machine's regional settings.
                    return string.Format("{0}>TID:{1}|{2}|{3}|{4}|{5}|{6}|LIN:{7}|{8}.\r\n Call Stack: {9}",
                        DateTime.UtcNow.ToString(System.Globalization.CultureInfo.CurrentCulture),
                        System.Threading.Thread.CurrentThread.ManagedThreadId,
                        EwsVersionIdentifier.GetIdentifier(),
                        ServiceConfiguration.GetHostName(),
                        System.Environment.UserName,
                        category,
                        methodInfo,
                        sourceLineNumber,
                        message,
                        sbCallStack);
                }
                else
                {
                    return string.Format("{0}>TID:{1}|{2}|{3}|{4}|{5}|{6}|LIN:{7}|{8}",
                        DateTime.UtcNow.ToString(System.Globalization.CultureInfo.CurrentCulture),
                        System.Threading.Thread.CurrentThread.ManagedThreadId,
                        EwsVersionIdentifier.GetIdentifier(),
                        ServiceConfiguration.GetHostName(),
                        System.Environment.UserName,
                        category,
                        methodInfo,
                        sourceLineNumber,
                        message);
                }
            }
            catch (Exception e)
            {
                // On any failure the message is returned alone, without the header fields, so the
                // caller still has text to log.
                Console.WriteLine(e.ToString());
                return message;
            }
        }
    }
}

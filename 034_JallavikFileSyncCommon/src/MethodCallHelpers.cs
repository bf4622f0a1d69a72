/*
 * Wraps an action in one of three exception policies: log and swallow, rethrow unchanged, or run a
 * handler and then rethrow.
 */
namespace Jallavik.FileSync.Common
{
    using System;

    public static class MethodCallHelpers
    {
        public static void CallWithExceptionsSupressed(Action methodCall)
        {
            try
            {
                methodCall();
            }
            catch (Exception ex)
            {
                // Only the method name and exception text are logged; the caller gets no sign that
                // the call failed.
                ConsoleWriter.WriteLine(methodCall.Method.Name + " threw exception, which was SUPPRESSED. Details: " + ex.ToString(), 1, 32);
            }
        }

        public static void CallWithExceptionsRaised(Action methodCall)
        {
            try
            {
                methodCall();
            }
            catch
            {
                throw;
            }
        }

        public static void CallWithExceptionsHandledThenRaised(Action methodCall, Action exceptionHandler)
        {
            try
            {
                // If the handler itself throws, that exception replaces the original one;
                // otherwise the bare throw keeps the original stack trace.
                methodCall();
            }
            catch
            {
                // Call exception handler
                exceptionHandler();
                // and then RAISE the exception
                throw;
            }
        }
    }
}

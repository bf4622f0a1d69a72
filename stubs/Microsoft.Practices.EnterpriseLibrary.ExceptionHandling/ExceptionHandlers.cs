// Stand-in for Enterprise Library Exception Handling (Microsoft.Practices.EnterpriseLibrary.ExceptionHandling):
// the handler contract, the custom handler's configuration element and the text exception
// formatter that writes an exception, its properties and its inner exceptions to a TextWriter.
using System;
using System.IO;
using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling
{
    /// <summary>A handler of a policy: gets the exception and returns the one the policy goes on with.</summary>
    public interface IExceptionHandler
    {
        Exception HandleException(Exception exception, Guid handlingInstanceId);
    }

    /// <summary>Writes an exception as text: a header, then for it and each inner exception its type, message, source and stack trace.</summary>
    public class TextExceptionFormatter
    {
        private int _indent;

        public TextExceptionFormatter(TextWriter writer, Exception exception)
        {
            if (writer == null) throw new ArgumentNullException("writer");
            if (exception == null) throw new ArgumentNullException("exception");
            Writer = writer;
            Exception = exception;
        }

        public TextWriter Writer { get; private set; }

        public Exception Exception { get; private set; }

        public virtual void Format()
        {
            WriteDescription();
            WriteDateTime(DateTime.UtcNow);
            for (Exception current = Exception; current != null; current = current.InnerException)
            {
                if (current != Exception)
                {
                    _indent++;
                    Indent();
                    Writer.WriteLine("Inner Exception");
                }
                WriteExceptionType(current.GetType());
                WriteMessage(current.Message);
                WriteSource(current.Source);
                WriteStackTrace(current.StackTrace);
            }
        }

        protected virtual void WriteDescription()
        {
            Writer.WriteLine("An exception of type '{0}' occurred and was caught.", Exception.GetType().FullName);
        }

        protected virtual void WriteDateTime(DateTime utcNow)
        {
            Writer.WriteLine(utcNow.ToLocalTime().ToString("G"));
        }

        protected virtual void WriteExceptionType(Type exceptionType)
        {
            Indent();
            Writer.WriteLine("Type : {0}", exceptionType.AssemblyQualifiedName);
        }

        protected virtual void WriteMessage(string message)
        {
            Indent();
            Writer.WriteLine("Message : {0}", message);
        }

        protected virtual void WriteSource(string source)
        {
            Indent();
            Writer.WriteLine("Source : {0}", source);
        }

        protected virtual void WriteStackTrace(string stackTrace)
        {
            Indent();
            Writer.WriteLine("Stack Trace : {0}", stackTrace);
        }

        /// <summary>Writes one tab for each level of inner exception reached.</summary>
        protected virtual void Indent()
        {
            for (int i = 0; i < _indent; i++)
            {
                Writer.Write("\t");
            }
        }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.Configuration
{
    /// <summary>The configuration element of a handler of the application's own type.</summary>
    public class CustomHandlerData : NameTypeConfigurationElement
    {
    }
}

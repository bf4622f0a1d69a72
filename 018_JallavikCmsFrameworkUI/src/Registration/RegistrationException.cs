/*
 * Carries a registration error message and a severity level; ValidatePath raises it with
 * Level.Error when a key already used for one path is reused for another.
 */
namespace Jallavik.Cms.Framework.UI.Registration
{
    using System;

    public class RegistrationException : Exception
    {
        public enum Level
        {
            Error, Warning
        }

        public RegistrationException (string message, Level logLevel) : base(message)
        {
            this.Message = message;
            this.LogLevel = logLevel;
        }

        public Level LogLevel { get; set; }

        public new string Message { get; set; }
    }
}

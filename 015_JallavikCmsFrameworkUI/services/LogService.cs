using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// Writes the UI's errors and warnings to the CMS log.
    /// </summary>
    public class LogService : ILogService
    {
        public void WriteError(string message)
        {
            Log.WriteError(message);
        }

        public void WriteWarning(string message)
        {
            Log.WriteWarning(message);
        }
    }
}

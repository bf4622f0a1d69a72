/*
 * Logging contract that has only two methods, one for errors and one for warnings.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface ILogService
    {
        void WriteError(string message);
        void WriteWarning(string message);
    }
}

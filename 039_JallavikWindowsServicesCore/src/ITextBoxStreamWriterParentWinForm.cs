/*
 * Exposes a filter string and two flags for showing log dates and thread ids.
 */
namespace Jallavik.WindowsServices.Core
{
    public interface ITextBoxStreamWriterParentWinForm
    {
        string FilterString { get; set; }

        bool ShowLogDate { get; set; }

        bool HideThreadId { get; set; }
    }
}

/*
 * Declares the callback signatures raised around widgets; only the edit callback carries data, a
 * settings string.
 */
namespace Jallavik.Cms.Widget
{
    public delegate void EditDelegate(string settings);
    public delegate void MinimizeDelegate();
    public delegate void MaximizeDelegate();
    public delegate void LoadDelegate();
    public delegate void CreateDelegate();
    public delegate void CloseDelegate();
}

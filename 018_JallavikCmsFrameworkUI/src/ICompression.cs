namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// Defines a process that will compress javascript
    /// </summary>
    public interface IJavaScriptCompressor
    {
        /// <summary>
        /// Receives script text and returns the compressed text.
        /// </summary>
        string Compress(string javaScript);
    }

    /// <summary>
    /// Defines a process that will compress css
    /// </summary>
    public interface ICssCompressor
    {
        string Compress(string css);
    }
}

namespace Jallavik.Utilities
{
    /// <summary>Text helpers of the CMS services: folder paths that end in a separator.</summary>
    public static class Text
    {
        /// <summary>The path with a separator at its end (a backslash unless it ends in / or \ already).</summary>
        public static string EnsureTrailingSlash(string path)
        {
            path = path ?? string.Empty;
            return path.EndsWith("\\") || path.EndsWith("/") ? path : path + "\\";
        }
    }
}

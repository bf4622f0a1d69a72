namespace Jallavik.FileSync.Common.Utility
{
    /// <summary>Path text helpers, as extension methods of the sync services' code.</summary>
    public static class StringExtensions
    {
        /// <summary>The path with a separator at its end (see Jallavik.Utilities.Text).</summary>
        public static string EnsureTrailingSlash(this string path)
        {
            return Jallavik.Utilities.Text.EnsureTrailingSlash(path);
        }
    }
}

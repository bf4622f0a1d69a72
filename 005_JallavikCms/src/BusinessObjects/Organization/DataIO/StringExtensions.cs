namespace Jallavik.Cms.BusinessObjects.Organization.DataIO
{
    using System;

    /// <summary>
    /// Class StringExtensions.
    /// </summary>
    internal static class StringExtensions
    {
        /// <summary>
        /// Determines whether the source contains the value, ignoring case.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="value">The value.</param>
        /// <returns><c>true</c> if contains the specified source; otherwise, <c>false</c>.</returns>
        public static bool ContainsInsensitive(this string source, string value)
        {
            // Ordinal comparison ignores culture, so matching does not change with the current
            // culture. A null source throws; an empty value always matches at index 0.
            return source.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0;
        }
    }
}

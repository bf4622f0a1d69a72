namespace Jallavik.Cms
{
    /// <summary>Text tests on optional values.</summary>
    public static class StringExtensions
    {
        /// <summary>True when the text is null or empty.</summary>
        public static bool IsValueNullOrEmpty(this string value)
        {
            return string.IsNullOrEmpty(value);
        }
    }
}

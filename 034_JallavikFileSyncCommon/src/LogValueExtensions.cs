namespace Jallavik.FileSync.Common
{
    /// <summary>The log formatting of ReadSafe and StateExtractor, called on the value itself.</summary>
    public static class LogValueExtensions
    {
        /// <summary>The value as ReadSafe.GetString shows it ("NULL", "EMPTY" or the text).</summary>
        public static string GetString(this object displayValue)
        {
            return ReadSafe.GetString(displayValue);
        }

        /// <summary>The properties of the value as StateExtractor.GetPropertyValues lists them.</summary>
        public static string GetPropertyValues(this object statefulObject, int maxLength, int logLevel)
        {
            return StateExtractor.GetPropertyValues(statefulObject, maxLength, logLevel);
        }
    }
}

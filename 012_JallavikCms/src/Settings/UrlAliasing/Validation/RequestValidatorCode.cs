namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    /// <summary>Result codes returned when validating a request.</summary>
    public enum RequestValidatorCode
    {
        /// <summary>
        /// None means no issue was found. Forbidden rejects the request, and Ignore skips alias
        /// handling for it.
        /// </summary>
        None,
        Forbidden,
        Ignore
    }
}

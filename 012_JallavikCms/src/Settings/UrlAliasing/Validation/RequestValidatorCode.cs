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
        Ignore,

        // The names 014's RequestValidator gives them: a work area path or an extension that
        // aliasing does not serve is left to the site; a .sys or .config alias is refused.
        RedirectOfSystemFile = Ignore,
        ProhibitedExtension = Forbidden
    }
}

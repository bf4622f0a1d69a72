namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    /// <summary>Result codes returned when validating a response target.</summary>
    public enum ResponseValidatorCode
    {
        /// <summary>
        /// NoTarget means the alias resolved to nothing.
        /// </summary>
        None,
        Forbidden,
        NoTarget,

        // The names 014's ResponseValidator gives them.
        ProhibitedExtension = Forbidden,
        MatchNotFound = NoTarget
    }
}

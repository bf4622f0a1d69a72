namespace Jallavik.Cms.Localization
{
    /// <summary>
    /// Provides accessor to language state
    /// </summary>
    public enum LanguageState
    {
        /// <summary>
        /// Indicates that a locale although defined has not been enabled
        /// </summary>
        Undefined = 0,
        /// <summary>
        /// Indicates that a locale has been defined 
        /// but may or may not have been enabled for 
        /// the site.
        /// </summary>
        Defined = 1,
        /// <summary>
        /// Indicates that the language has been enabled on the server
        /// but not for the current site. See also SiteEnabled.
        /// </summary>
        Active = 2,
        /// <summary>
        /// Indiciates that the language has been enabled for the current site
        /// See also Active.
        /// </summary>
        SiteEnabled = 3,
        /// <summary>
        /// The names the locale DAL gives Defined and Active.
        /// </summary>
        Installed = Defined,
        Enabled = Active,
        /// <summary>
        /// A locale of the .NET cultures that the database does not define.
        /// </summary>
        System = 4
    }
}

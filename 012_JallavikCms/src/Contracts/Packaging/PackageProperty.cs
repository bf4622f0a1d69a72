namespace Jallavik.Cms.Contracts.Packaging
{
    /// <summary>
    /// The properties of a package that can be evaluated or sorted against.
    /// </summary>
    public enum PackageProperty
    {
        /// <summary>
        /// The package Id
        /// </summary>
        Id,

        /// <summary>
        /// The details of the package
        /// </summary>
        Detail,

        /// <summary>
        /// The package name
        /// </summary>
        Name,

        /// <summary>
        /// The last modified date
        /// </summary>
        DateModified,
    }
}

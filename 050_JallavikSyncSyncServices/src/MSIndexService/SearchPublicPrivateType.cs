namespace Jallavik.Sync.SyncServices.MSIndexService
{
    /// <summary>
    /// Values for search filtering by public, private or main content, with or without folders as well
    /// </summary>
    public enum SearchPublicPrivateType
    {
        /// <summary>
        /// Implicitly numbered 0 to 3; inserting a member renumbers later ones.
        /// </summary>
        PublicToPrivateContent,
        PublicToPrivateFolder,
        PrivateToPublicContent,
        PrivateToPublicFolder
    }
}

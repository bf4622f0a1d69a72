namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// The type of things being synced.
    /// </summary>
    [DataContract]
    public enum ESyncType
    {
        /// <summary>
        /// Not specified.
        /// </summary>
        [EnumMember]
        UnSpecified,

        /// <summary>
        /// The profile
        /// </summary>
        [EnumMember]
        Profile,

        /// <summary>
        /// The package
        /// </summary>
        [EnumMember]
        Package,

        /// <summary>
        /// The content
        /// </summary>
        [EnumMember]
        Content,

        /// <summary>
        /// The folders
        /// </summary>
        [EnumMember]
        Folder,

        /// <summary>
        /// The template
        /// </summary>
        [EnumMember]
        TemplateFile,
        
        /// <summary>
        /// Multi Site Config
        /// </summary>
        [EnumMember]
        MultiSite,

        // The names the sync service's strategy routers (Jallavik.Sync.Communication) give the
        // types above.
        SyncAll = Content,
        SyncProfile = Profile,
        SyncPackage = Package,
        FolderBased = Folder,
        SyncTemplateFile = TemplateFile,
    }
}

using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core.Enum
{
    /// <summary>
    /// Each member names a sync scope kind; members carry EnumMember, so data-contract
    /// serialization writes the name, and renaming a member breaks peers still sending the old
    /// name.
    /// </summary>
    [Serializable]
    [DataContract]
    public enum SyncScopeProvider
    {
        [EnumMember]
        FullInitialSync,
        [EnumMember]
        DomainInitialSync,
        [EnumMember]
        FullSync,
        [EnumMember]
        DomainSync,
        [EnumMember]
        FolderSync,
        [EnumMember]
        ContentSync,
        [EnumMember]
        CustomSync,
        [EnumMember]
        PreviewSync,
        [EnumMember]
        BackupRestoreSync,
        [EnumMember]
        MenuSync,
        [EnumMember]
        MetadataSync,
        [EnumMember]
        TaxonomySync,
        [EnumMember]
        UserGeneratedContentSync,
        [EnumMember]
        PackageDefinitionSync,
        [EnumMember]
        UsersSync,
        [EnumMember]
        GroupsSync,
        [EnumMember]
        CollectionSync,
        // Providers 033 (Jallavik.DbSync.Framework) names apart from the ones above.
        [EnumMember]
        MultipleSync,
        [EnumMember]
        FilteringProvider,
        [EnumMember]
        FileSystem,
        [EnumMember]
        IsApp,
        [EnumMember]
        ModelAndContentAndFolder,
        [EnumMember]
        ModelOnly,

        // The names 033 gives the providers above.
        Preview = PreviewSync,
        Default = FullSync,
        UsersOnly = UsersSync,
        CustomOnly = CustomSync
    }
}

/*
 * Lists the sync scope kinds as a data-contract enum. The members marked EnumMember get implicit
 * values 0 through 27 in declaration order and form the serialized contract. The later unmarked
 * names are aliases that reuse those numbers, so comparisons, switches and serialization treat an
 * alias and its target as one value. Enum.ToString on a shared value may return either name.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core.Enum
{
    [Serializable]
    [DataContract]
    public enum SyncScopeProvider
    {
        /// <summary>
        /// Declaration order fixes each value, so inserting a member here shifts every later number
        /// and every alias pointing past it.
        /// </summary>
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

        // Providers 038 (Jallavik.Sync.Communication) loads a scope model for, apart from the ones above.
        [EnumMember]
        LanguageScopeProvider,
        [EnumMember]
        GlobalizationScopeProvider,
        [EnumMember]
        SearchScopeProvider,
        [EnumMember]
        ForumScopeProvider,
        [EnumMember]
        FolderThemeScopeProvider,
        // The names 033 gives the providers above.
        Preview = PreviewSync,
        /// <summary>
        /// Default and FullSync are both 2, so a switch cannot list them as separate cases.
        /// </summary>
        Default = FullSync,
        UsersOnly = UsersSync,
        CustomOnly = CustomSync,
        // The names 038 gives the providers above.
        Initial = FullInitialSync,
        Eksync = FullSync,
        Advanced = DomainInitialSync,
        Simple = DomainSync,
        Dne = BackupRestoreSync,
        /// <summary>
        /// Search resolves to SearchScopeProvider, which is 25.
        /// </summary>
        Search = SearchScopeProvider,
        Jallavik = FolderSync,
        /// <summary>
        /// Jallavik and DirectoryScopeProvider both name FolderSync, value 4.
        /// </summary>
        DirectoryScopeProvider = FolderSync,
        Groups = GroupsSync,
        UserSyncProvider = UsersSync,
        UGCVersion811 = UserGeneratedContentSync,
        MenuOnlyDBScope = MenuSync,
        MenuScopeProvider = MenuSync,
        PackageDefinitionOnlyDBScope = PackageDefinitionSync,
        TaxonomyOnlyDBScope = TaxonomySync,
        TaxonomyScopeProvider = TaxonomySync,
        MiscOptionalConfigurationScope = CollectionSync,
        CollectionsScopeProvider = CollectionSync,
        /// <summary>
        /// Preview and DependencyPreview both resolve to PreviewSync, value 7.
        /// </summary>
        DependencyPreview = PreviewSync,
        CorrectDependentContent = ContentSync,
        ContentScopeProvider = ContentSync,
    }
}

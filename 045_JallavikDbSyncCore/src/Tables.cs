/*
 * Maps database table names to table-specific query builders. Each nested static class inside
 * Tables pairs a fixed table name, returned by its TableName property, with a CreateQueryBuilder
 * factory that passes the caller's VersionDetail to a new builder type for that table. Callers
 * reach a table as Tables.X.TableName or Tables.X.CreateQueryBuilder(siteVersion). None of these
 * classes holds fields or state, so the factories need no setup and no particular call order. The
 * nested Names class repeats the table names as compile-time constants. The two copies of each
 * name are kept apart, so renaming a table means editing both.
 */
namespace Jallavik.DbSync.Core
{
    using System.Data.SqlClient;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Acts only as a container for the nested classes and has no members of its own. Because it is
    /// static it can never be instantiated, and every lookup is written through it, as in
    /// Tables.Users.TableName.
    /// </summary>
    public static class Tables
    {

/// <summary>
/// Sets the pattern for the classes that follow: a static class marked [LinkerClass], a TableName
/// getter that returns a literal, and a CreateQueryBuilder that hands siteVersion to the
/// constructor of one specific builder type.
/// </summary>
[LinkerClass]
public static class ActionRequestEmailTbl
{
    /// <summary>
    /// This is a getter, not a const, so the value is read at run time from this assembly. Callers
    /// in other assemblies see a change here without being rebuilt, unlike the Names constants. The
    /// literal matches Names.action_request_email_tbl.
    /// </summary>
    public static string TableName { get { return "action_request_email_tbl"; } }

    /// <summary>
    /// Does no check on siteVersion, so a null value reaches the builder constructor unchanged.
    /// Each call returns a new builder, so two calls never share a builder object. Only siteVersion
    /// goes into the builder; TableName is not passed to it.
    /// </summary>
    public static ActionRequestEmailTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ActionRequestEmailTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// This table name differs from ActionRequestEmailTbl's only by the "_email" segment. Mixing the
/// two up still compiles and just targets the other table.
/// </summary>
[LinkerClass]
public static class ActionRequestTbl
{
    public static string TableName { get { return "action_request_tbl"; } }

    /// <summary>
    /// The declared return type is the concrete builder class rather than a common base, so callers
    /// can use that builder's own members without a cast.
    /// </summary>
    public static ActionRequestTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ActionRequestTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The using directives do not import Tables itself. Code in other namespaces must write
/// Tables.BoardTbl, or add a using static directive for Tables.
/// </summary>
[LinkerClass]
public static class BoardTbl
{
    public static string TableName { get { return "board_tbl"; } }

    public static BoardTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new BoardTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "catalog_attribute_tbl" and CatalogTypeAttributeTbl's "catalog_type_attribute_tbl" differ only
/// by "_type". Keep each builder tied to its own string.
/// </summary>
[LinkerClass]
public static class CatalogAttributeTbl
{
    public static string TableName { get { return "catalog_attribute_tbl"; } }

    public static CatalogAttributeTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CatalogAttributeTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// At 37 characters this is the longest name here. Worked out: catalog(7) + _ + entry(5) + _ +
/// member(6) + _ + subscription(12) + _ + tbl(3) = 37, well inside SQL Server's 128-character
/// identifier limit.
/// </summary>
[LinkerClass]
public static class CatalogEntryMemberSubscriptionTbl
{
    public static string TableName { get { return "catalog_entry_member_subscription_tbl"; } }

    public static CatalogEntryMemberSubscriptionTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CatalogEntryMemberSubscriptionTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "catalog_entry_tbl" shares the "catalog_entry_" prefix with
/// catalog_entry_member_subscription_tbl. A prefix match such as LIKE 'catalog_entry%' therefore
/// finds both tables, not just this one.
/// </summary>
[LinkerClass]
public static class CatalogEntryTbl
{
    public static string TableName { get { return "catalog_entry_tbl"; } }

    public static CatalogEntryTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CatalogEntryTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Sorted with the other catalog tables, but its string has "_type" in the middle, so it does not
/// share a prefix with catalog_attribute_tbl beyond "catalog_".
/// </summary>
[LinkerClass]
public static class CatalogTypeAttributeTbl
{
    public static string TableName { get { return "catalog_type_attribute_tbl"; } }

    public static CatalogTypeAttributeTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CatalogTypeAttributeTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The table name puts an underscore after "cms", while CmsPackageTbl's "cmspackage_tbl" does not.
/// The spelling can't be predicted from the class name alone.
/// </summary>
[LinkerClass]
public static class CmsAuditTbl
{
    public static string TableName { get { return "cms_audit_tbl"; } }

    public static CmsAuditTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CmsAuditTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The plural "comments" in the string must be kept exactly. The class name carries the plural as
/// well, but nothing ties the two together apart from these literals.
/// </summary>
[LinkerClass]
public static class CommentsTbl
{
    public static string TableName { get { return "comments_tbl"; } }

    public static CommentsTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CommentsTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Together with content_statistics_tbl and the other "content_" tables, this name begins with
/// "content". Any prefix test on "content" matches all of them as well as the plain "content"
/// table.
/// </summary>
[LinkerClass]
public static class ContentRatingTbl
{
    public static string TableName { get { return "content_rating_tbl"; } }

    public static ContentRatingTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ContentRatingTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class ContentStatisticsTbl
{
    public static string TableName { get { return "content_statistics_tbl"; } }

    public static ContentStatisticsTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ContentStatisticsTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The factory follows the same single-argument form, so code that builds query builders from a
/// list of table classes can treat this one like the rest.
/// </summary>
[LinkerClass]
public static class CouponApplicationTbl
{
    public static string TableName { get { return "coupon_application_tbl"; } }

    public static CouponApplicationTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CouponApplicationTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The string is "custompropertyobject_tbl", with no underscores between the words that the class
/// name spells with capitals. Table names here can't be derived from class names mechanically.
/// </summary>
[LinkerClass]
public static class CustomPropertyObjectTbl
{
    public static string TableName { get { return "custompropertyobject_tbl"; } }

    public static CustomPropertyObjectTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CustomPropertyObjectTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The class name is lower case after its first letter, but its builder type is spelled
/// CustomPropertyTblQueryBuilder. Search for the builder by that spelling, not by the class name
/// plus a suffix.
/// </summary>
[LinkerClass]
public static class Custompropertytbl
{
    public static string TableName { get { return "customproperty_tbl"; } }

    public static CustomPropertyTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CustomPropertyTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// As with Custompropertytbl, the class name and the builder name differ in casing: this returns
/// CustomPropertyValueTblQueryBuilder for "custompropertyvalue_tbl".
/// </summary>
[LinkerClass]
public static class Custompropertyvaluetbl
{
    public static string TableName { get { return "custompropertyvalue_tbl"; } }

    public static CustomPropertyValueTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CustomPropertyValueTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The lower-case class name maps to the underscored string "dynamic_definition_tbl" and to the
/// builder DynamicDefinitionTblQueryBuilder. All three spellings differ.
/// </summary>
[LinkerClass]
public static class Dynamicdefinitiontbl
{
    public static string TableName { get { return "dynamic_definition_tbl"; } }

    public static DynamicDefinitionTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new DynamicDefinitionTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "email_from_tbl" and "email_messages_tbl" share the "email_" prefix, while
/// action_request_email_tbl has "email" in the middle instead.
/// </summary>
[LinkerClass]
public static class EmailFromTbl
{
    public static string TableName { get { return "email_from_tbl"; } }

    public static EmailFromTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new EmailFromTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The plural "messages" is part of the stored name. A singular spelling would name a different
/// table.
/// </summary>
[LinkerClass]
public static class EmailMessagesTbl
{
    public static string TableName { get { return "email_messages_tbl"; } }

    public static EmailMessagesTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new EmailMessagesTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// This name has no "_tbl" suffix and no underscores, and its builder keeps the class's casing
/// (ExternalcontenttypeQueryBuilder). Code that appends or strips "_tbl" must not assume the suffix
/// is there.
/// </summary>
[LinkerClass]
public static class Externalcontenttype
{
    public static string TableName { get { return "externalcontenttype"; } }

    public static ExternalcontenttypeQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ExternalcontenttypeQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Like the other factories, this wraps siteVersion without changing it. Whatever version handling
/// a query needs is left to FavoritesTblQueryBuilder.
/// </summary>
[LinkerClass]
public static class FavoritesTbl
{
    public static string TableName { get { return "favorites_tbl"; } }

    public static FavoritesTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FavoritesTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// flag_def_tbl, flag_item_tbl and flag_object_tbl share the "flag_" prefix. folder_flag_tbl does
/// not start with it, so a prefix search on "flag_" leaves that table out.
/// </summary>
[LinkerClass]
public static class FlagDefTbl
{
    public static string TableName { get { return "flag_def_tbl"; } }

    public static FlagDefTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FlagDefTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class FlagItemTbl
{
    public static string TableName { get { return "flag_item_tbl"; } }

    public static FlagItemTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FlagItemTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class FlagObjectTbl
{
    public static string TableName { get { return "flag_object_tbl"; } }

    public static FlagObjectTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FlagObjectTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "folder_flag_tbl" starts with "folder_", as do folder_meta_tbl, folder_taxonomy_tbl,
/// folder_to_template_tbl and folder_to_xml_tbl. content_folder_tbl, custom_field_folder_tbl and
/// library_folder_tbl have "folder" later in the name.
/// </summary>
[LinkerClass]
public static class FolderFlagTbl
{
    public static string TableName { get { return "folder_flag_tbl"; } }

    public static FolderFlagTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FolderFlagTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Compare edit_meta_tbl, save_meta_tbl and content_meta_tbl. Each "_meta_" table is its own class
/// with its own builder.
/// </summary>
[LinkerClass]
public static class FolderMetaTbl
{
    public static string TableName { get { return "folder_meta_tbl"; } }

    public static FolderMetaTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FolderMetaTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "form_validation" is a prefix of both this name and "form_validation_history", so exact
/// comparison is needed to tell the three validation tables apart.
/// </summary>
[LinkerClass]
public static class FormValidationEdit
{
    public static string TableName { get { return "form_validation_edit"; } }

    public static FormValidationEditQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FormValidationEditQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The shortest of the three validation names. Note that it has no "_tbl" suffix, unlike form_tbl.
/// </summary>
[LinkerClass]
public static class FormValidation
{
    public static string TableName { get { return "form_validation"; } }

    public static FormValidationQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FormValidationQueryBuilder(siteVersion);
    }
}

/// <summary>
/// index_config and index_text both lack the "_tbl" suffix that most names here carry.
/// </summary>
[LinkerClass]
public static class IndexConfig
{
    public static string TableName { get { return "index_config"; } }

    public static IndexConfigQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new IndexConfigQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class IndexText
{
    public static string TableName { get { return "index_text"; } }

    public static IndexTextQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new IndexTextQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "language_type" ends in "_type" rather than "_tbl", like metadata_type and task_change_type.
/// </summary>
[LinkerClass]
public static class LanguageType
{
    public static string TableName { get { return "language_type"; } }

    public static LanguageTypeQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LanguageTypeQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The class name has two capitalised words, but the table string "libtype" is one lower-case word
/// with no underscore.
/// </summary>
[LinkerClass]
public static class LibType
{
    public static string TableName { get { return "libtype"; } }

    public static LibTypeQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LibTypeQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The localization tables spell out "table" in full and use neither underscores nor a "_tbl"
/// suffix. For example, "localizationjobfiletable" goes with class LocalizationJobFileTable.
/// </summary>
[LinkerClass]
public static class LocalizationJobFileTable
{
    public static string TableName { get { return "localizationjobfiletable"; } }

    public static LocalizationJobFileTableQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LocalizationJobFileTableQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "localizationjobtable" is a prefix-free sibling of "localizationjobfiletable". The two share
/// only "localizationjob", and differ at the next character, "t" versus "f".
/// </summary>
[LinkerClass]
public static class LocalizationJobTable
{
    public static string TableName { get { return "localizationjobtable"; } }

    public static LocalizationJobTableQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LocalizationJobTableQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Follows the same lower-case, underscore-free spelling as the other localization names, so the
/// class name cannot be turned into the string by inserting underscores.
/// </summary>
[LinkerClass]
public static class LocalizationObjectTable
{
    public static string TableName { get { return "localizationobjecttable"; } }

    public static LocalizationObjectTableQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LocalizationObjectTableQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Only siteVersion is forwarded. Any per-version differences for this table are decided inside
/// LocalizationSkeletonTableQueryBuilder, not here.
/// </summary>
[LinkerClass]
public static class LocalizationSkeletonTable
{
    public static string TableName { get { return "localizationskeletontable"; } }

    public static LocalizationSkeletonTableQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LocalizationSkeletonTableQueryBuilder(siteVersion);
    }
}

/// <summary>
/// This is the last of the five localization classes. Each one maps to a distinct lower-case string
/// and a distinct builder type.
/// </summary>
[LinkerClass]
public static class LocalizationTargetTable
{
    public static string TableName { get { return "localizationtargettable"; } }

    public static LocalizationTargetTableQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LocalizationTargetTableQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "media_default_tbl" keeps an underscore between every word and ends in "_tbl", matching the
/// class name's word breaks one for one.
/// </summary>
[LinkerClass]
public static class MediaDefaultTbl
{
    public static string TableName { get { return "media_default_tbl"; } }

    public static MediaDefaultTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new MediaDefaultTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "menu_tbl" and "menu_to_item_tbl" share the "menu_" prefix. A prefix match on "menu_" returns
/// both.
/// </summary>
[LinkerClass]
public static class MenuTbl
{
    public static string TableName { get { return "menu_tbl"; } }

    public static MenuTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new MenuTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class MenuToItemTbl
{
    public static string TableName { get { return "menu_to_item_tbl"; } }

    public static MenuToItemTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new MenuToItemTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The string is "messageboard_tbl", with no underscore inside "messageboard", while BoardTbl maps
/// to "board_tbl". An ends-with test on "board_tbl" matches only BoardTbl's name, since this one
/// ends "eboard_tbl".
/// </summary>
[LinkerClass]
public static class MessageBoardTbl
{
    public static string TableName { get { return "messageboard_tbl"; } }

    public static MessageBoardTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new MessageBoardTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The class name writes "Metadata" as one word, and the string "metadata_type" agrees, with an
/// underscore only before "type".
/// </summary>
[LinkerClass]
public static class MetadataType
{
    public static string TableName { get { return "metadata_type"; } }

    public static MetadataTypeQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new MetadataTypeQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The two capitalised words in the class name become the single lower-case word "micromessage" in
/// the table string.
/// </summary>
[LinkerClass]
public static class MicroMessageTbl
{
    public static string TableName { get { return "micromessage_tbl"; } }

    public static MicroMessageTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new MicroMessageTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "nav_stage_tbl" and "nav_tbl" differ only by "_stage". The same holds for
/// nav_to_content_stage_tbl versus nav_to_content_tbl below.
/// </summary>
[LinkerClass]
public static class NavStageTbl
{
    public static string TableName { get { return "nav_stage_tbl"; } }

    public static NavStageTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new NavStageTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "nav_tbl" is the shortest nav name. It is not a prefix of the others, because they continue with
/// "stage" or "to_content" before "_tbl".
/// </summary>
[LinkerClass]
public static class NavTbl
{
    public static string TableName { get { return "nav_tbl"; } }

    public static NavTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new NavTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Pairs with NavToContentTbl. The strings differ by the "_stage" segment just before "_tbl",
/// mirroring NavStageTbl and NavTbl.
/// </summary>
[LinkerClass]
public static class NavToContentStageTbl
{
    public static string TableName { get { return "nav_to_content_stage_tbl"; } }

    public static NavToContentStageTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new NavToContentStageTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Returns a NavToContentTblQueryBuilder, not the stage variant. Mixing up the two factories
/// compiles silently because both take the same argument.
/// </summary>
[LinkerClass]
public static class NavToContentTbl
{
    public static string TableName { get { return "nav_to_content_tbl"; } }

    public static NavToContentTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new NavToContentTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Unlike CmsAuditTbl's "cms_audit_tbl", this string has no underscore after "cms":
/// "cmspackage_tbl".
/// </summary>
[LinkerClass]
public static class CmsPackageTbl
{
    public static string TableName { get { return "cmspackage_tbl"; } }

    public static CmsPackageTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CmsPackageTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "passwordhistory_tbl" joins the two words of the class name without an underscore.
/// </summary>
[LinkerClass]
public static class PasswordHistoryTbl
{
    public static string TableName { get { return "passwordhistory_tbl"; } }

    public static PasswordHistoryTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new PasswordHistoryTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The singular "permission_desc" is a different name from PermissionsTbl's plural
/// "permissions_tbl". The shared stem does not make them interchangeable.
/// </summary>
[LinkerClass]
public static class PermissionDesc
{
    public static string TableName { get { return "permission_desc"; } }

    public static PermissionDescQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new PermissionDescQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The string keeps "preapproval" as one word. Approval_tbl and approval_status_tbl are separate
/// tables with their own classes.
/// </summary>
[LinkerClass]
public static class PreapprovalTbl
{
    public static string TableName { get { return "preapproval_tbl"; } }

    public static PreapprovalTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new PreapprovalTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Follows the common pattern without variation: the word, then "_tbl", then a builder named after
/// the class.
/// </summary>
[LinkerClass]
public static class PriceTbl
{
    public static string TableName { get { return "price_tbl"; } }

    public static PriceTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new PriceTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "save_meta_tbl" and SaveTbl's "save_tbl" share "save_". A prefix match on "save_" covers both
/// tables.
/// </summary>
[LinkerClass]
public static class SaveMetaTbl
{
    public static string TableName { get { return "save_meta_tbl"; } }

    public static SaveMetaTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new SaveMetaTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "share_sync_tbl", "sync_resolve_tbl" and "taxonomy_sync_tbl" all contain "sync" but in different
/// places. Only "sync_resolve_tbl" starts with it.
/// </summary>
[LinkerClass]
public static class ShareSyncTbl
{
    public static string TableName { get { return "share_sync_tbl"; } }

    public static ShareSyncTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ShareSyncTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The plural "subscriptions_tbl" differs from the singular "subscription" inside
/// catalog_entry_member_subscription_tbl. An exact match picks this table only.
/// </summary>
[LinkerClass]
public static class SubscriptionsTbl
{
    public static string TableName { get { return "subscriptions_tbl"; } }

    public static SubscriptionsTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new SubscriptionsTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class SyncResolveTbl
{
    public static string TableName { get { return "sync_resolve_tbl"; } }

    public static SyncResolveTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new SyncResolveTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "tag_statistics_tbl" and "tag_tbl" share the "tag_" prefix. object_tags_tbl and
/// tagged_object_tbl are spelled differently and do not start with it.
/// </summary>
[LinkerClass]
public static class TagStatisticsTbl
{
    public static string TableName { get { return "tag_statistics_tbl"; } }

    public static TagStatisticsTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TagStatisticsTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class TagTbl
{
    public static string TableName { get { return "tag_tbl"; } }

    public static TagTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TagTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "task_change_type" ends in "_type", "tasks" has no suffix, and "task_type_tbl" uses "_tbl". The
/// three task names follow three different endings.
/// </summary>
[LinkerClass]
public static class TaskChangeType
{
    public static string TableName { get { return "task_change_type"; } }

    public static TaskChangeTypeQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaskChangeTypeQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The table is just "tasks": plural, with no suffix. The class name matches it apart from the
/// leading capital.
/// </summary>
[LinkerClass]
public static class Tasks
{
    public static string TableName { get { return "tasks"; } }

    public static TasksQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TasksQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class TaskTypeTbl
{
    public static string TableName { get { return "task_type_tbl"; } }

    public static TaskTypeTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaskTypeTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "tax_class_tbl" starts with "tax_", not "taxonomy", so it is not caught by a prefix search on
/// "taxonomy".
/// </summary>
[LinkerClass]
public static class TaxClassTbl
{
    public static string TableName { get { return "tax_class_tbl"; } }

    public static TaxClassTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaxClassTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// taxonomy_children_tbl, taxonomy_config_tbl, taxonomy_sync_tbl, taxonomy_tbl and
/// taxonomy_item_tbl all start with "taxonomy_". Each still has its own builder type.
/// </summary>
[LinkerClass]
public static class TaxonomyChildrenTbl
{
    public static string TableName { get { return "taxonomy_children_tbl"; } }

    public static TaxonomyChildrenTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaxonomyChildrenTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class TaxonomyConfigTbl
{
    public static string TableName { get { return "taxonomy_config_tbl"; } }

    public static TaxonomyConfigTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaxonomyConfigTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class TaxonomySyncTbl
{
    public static string TableName { get { return "taxonomy_sync_tbl"; } }

    public static TaxonomySyncTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaxonomySyncTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "taxonomy_tbl" is the base form of the taxonomy names. A string comparison has to be exact to
/// separate it from the longer ones.
/// </summary>
[LinkerClass]
public static class TaxonomyTbl
{
    public static string TableName { get { return "taxonomy_tbl"; } }

    public static TaxonomyTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaxonomyTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The plural "templates_tbl" differs from the singular "template" in folder_to_template_tbl.
/// </summary>
[LinkerClass]
public static class TemplatesTbl
{
    public static string TableName { get { return "templates_tbl"; } }

    public static TemplatesTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TemplatesTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class Todoitemassignment
{
    public static string TableName { get { return "todoitemassignment"; } }

    public static TodoitemassignmentQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TodoitemassignmentQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class TodoItem
{
    public static string TableName { get { return "todoitem"; } }

    public static TodoItemQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TodoItemQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class ToDoList
{
    public static string TableName { get { return "todolist"; } }

    public static ToDoListQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ToDoListQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "blog_roll_tbl" is singular "blog", while BlogsTbl maps to the plural "blogs_tbl".
/// </summary>
[LinkerClass]
public static class BlogRollTbl
{
    public static string TableName { get { return "blog_roll_tbl"; } }

    public static BlogRollTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new BlogRollTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class BlogsTbl
{
    public static string TableName { get { return "blogs_tbl"; } }

    public static BlogsTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new BlogsTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// A plain single-word table following the usual "_tbl" form. The factory adds nothing beyond
/// wrapping siteVersion.
/// </summary>
[LinkerClass]
public static class CategoryTbl
{
    public static string TableName { get { return "category_tbl"; } }

    public static CategoryTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CategoryTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The string matches Names.attachment_tbl, which is the last constant in Names.
/// </summary>
[LinkerClass]
public static class AttachmentTbl
{
    public static string TableName { get { return "attachment_tbl"; } }

    public static AttachmentTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new AttachmentTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "community_group_tbl" is unrelated by spelling to "usergroups" and "user_to_group_tbl". Each
/// group-related name maps to a different class.
/// </summary>
[LinkerClass]
public static class CommunityGroupTbl
{
    public static string TableName { get { return "community_group_tbl"; } }

    public static CommunityGroupTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CommunityGroupTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// Shares the "form_validation" prefix with FormValidation and FormValidationEdit, and like them
/// carries no "_tbl" suffix.
/// </summary>
[LinkerClass]
public static class FormValidationHistory
{
    public static string TableName { get { return "form_validation_history"; } }

    public static FormValidationHistoryQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FormValidationHistoryQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class ForumTbl
{
    public static string TableName { get { return "forum_tbl"; } }

    public static ForumTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ForumTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The class name capitalises only "Messageboardmoderation" and "Tbl", and the builder
/// MessageboardmoderationTblQueryBuilder keeps that casing. MessageBoardTbl, by contrast,
/// capitalises the B.
/// </summary>
[LinkerClass]
public static class MessageboardmoderationTbl
{
    public static string TableName { get { return "messageboardmoderation_tbl"; } }

    public static MessageboardmoderationTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new MessageboardmoderationTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "usergroups" joins the words with no underscore and no suffix, while the related
/// "user_to_group_tbl" uses underscores throughout.
/// </summary>
[LinkerClass]
public static class UserGroups
{
    public static string TableName { get { return "usergroups"; } }

    public static UserGroupsQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UserGroupsQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The singular "user_permission" contrasts with "permissions_tbl" and "permission_desc". All three
/// are separate tables.
/// </summary>
[LinkerClass]
public static class UserPermission
{
    public static string TableName { get { return "user_permission"; } }

    public static UserPermissionQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UserPermissionQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The table is just "users". Other user names begin "user_" (singular) except "users_pref_tbl",
/// which keeps the plural.
/// </summary>
[LinkerClass]
public static class Users
{
    public static string TableName { get { return "users"; } }

    public static UsersQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UsersQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class UserDefaultPreferenceTbl
{
    public static string TableName { get { return "user_default_preference_tbl"; } }

    public static UserDefaultPreferenceTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UserDefaultPreferenceTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "users_pref_tbl" starts with the plural "users_", unlike "user_default_preference_tbl", and
/// abbreviates "pref". The two strings cannot be derived from each other.
/// </summary>
[LinkerClass]
public static class UsersPrefTbl
{
    public static string TableName { get { return "users_pref_tbl"; } }

    public static UsersPrefTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UsersPrefTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "user_to_board" has no "_tbl" suffix, while its neighbour "user_to_group_tbl" does.
/// </summary>
[LinkerClass]
public static class UserToBoard
{
    public static string TableName { get { return "user_to_board"; } }

    public static UserToBoardQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UserToBoardQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class UserToGroupTbl
{
    public static string TableName { get { return "user_to_group_tbl"; } }

    public static UserToGroupTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UserToGroupTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class WatchTbl
{
    public static string TableName { get { return "watch_tbl"; } }

    public static WatchTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new WatchTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "xml_collection_tbl" and "xml_index" share "xml_", but only the first ends in "_tbl".
/// folder_to_xml_tbl has "xml" near the end.
/// </summary>
[LinkerClass]
public static class XmlCollectionTbl
{
    public static string TableName { get { return "xml_collection_tbl"; } }

    public static XmlCollectionTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new XmlCollectionTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class XmlIndex
{
    public static string TableName { get { return "xml_index"; } }

    public static XmlIndexQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new XmlIndexQueryBuilder(siteVersion);
    }
}
/// <summary>
/// "approval_status_tbl" and "approval_tbl" share "approval_". Only exact comparison separates
/// them, as with the other prefix pairs.
/// </summary>
[LinkerClass]
public static class ApprovalStatusTbl
{
    public static string TableName { get { return "approval_status_tbl"; } }

    public static ApprovalStatusTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ApprovalStatusTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class ApprovalTbl
{
    public static string TableName { get { return "approval_tbl"; } }

    public static ApprovalTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ApprovalTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "assetdatatable" and "assetrevisiontable" spell "table" out and join all words, like the
/// localization names.
/// </summary>
[LinkerClass]
public static class AssetDataTable
{
    public static string TableName { get { return "assetdatatable"; } }

    public static AssetDataTableQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new AssetDataTableQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class AssetRevisionTable
{
    public static string TableName { get { return "assetrevisiontable"; } }

    public static AssetRevisionTableQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new AssetRevisionTableQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "content_edit" has no "_tbl" suffix and begins with "content_". A prefix test on "content"
/// matches it together with the plain "content" table.
/// </summary>
[LinkerClass]
public static class ContentEdit
{
    public static string TableName { get { return "content_edit"; } }

    public static ContentEditQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ContentEditQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class ContentFolderTbl
{
    public static string TableName { get { return "content_folder_tbl"; } }

    public static ContentFolderTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ContentFolderTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class ContentMetaTbl
{
    public static string TableName { get { return "content_meta_tbl"; } }

    public static ContentMetaTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ContentMetaTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The table name is the bare word "content", which is a prefix of every "content_" name here. Code
/// that matches tables by StartsWith("content") will match all of them.
/// </summary>
[LinkerClass]
public static class Content
{
    public static string TableName { get { return "content"; } }

    public static ContentQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ContentQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "custom_field_folder_tbl" uses underscores between words, unlike the joined "customproperty"
/// names. Spelling conventions vary even within related tables.
/// </summary>
[LinkerClass]
public static class CustomFieldFolderTbl
{
    public static string TableName { get { return "custom_field_folder_tbl"; } }

    public static CustomFieldFolderTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new CustomFieldFolderTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class DynamicDataTbl
{
    public static string TableName { get { return "dynamic_data_tbl"; } }

    public static DynamicDataTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new DynamicDataTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class EditMetaTbl
{
    public static string TableName { get { return "edit_meta_tbl"; } }

    public static EditMetaTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new EditMetaTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "folder_taxonomy_tbl" starts with "folder_", not "taxonomy_", so it falls outside a prefix
/// search for taxonomy tables.
/// </summary>
[LinkerClass]
public static class FolderTaxonomyTbl
{
    public static string TableName { get { return "folder_taxonomy_tbl"; } }

    public static FolderTaxonomyTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FolderTaxonomyTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class FolderToTemplateTbl
{
    public static string TableName { get { return "folder_to_template_tbl"; } }

    public static FolderToTemplateTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FolderToTemplateTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class FolderToXmlTbl
{
    public static string TableName { get { return "folder_to_xml_tbl"; } }

    public static FolderToXmlTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FolderToXmlTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "form_tbl" carries the "_tbl" suffix, while the three form_validation names do not.
/// </summary>
[LinkerClass]
public static class FormTbl
{
    public static string TableName { get { return "form_tbl"; } }

    public static FormTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new FormTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class LibraryFolderTbl
{
    public static string TableName { get { return "library_folder_tbl"; } }

    public static LibraryFolderTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LibraryFolderTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "library" is a bare word and a prefix of "library_folder_tbl". Only exact comparison separates
/// the two.
/// </summary>
[LinkerClass]
public static class Library
{
    public static string TableName { get { return "library"; } }

    public static LibraryQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new LibraryQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class ObjectTagsTbl
{
    public static string TableName { get { return "object_tags_tbl"; } }

    public static ObjectTagsTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new ObjectTagsTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// "page_to_object" has no "_tbl" suffix, unlike the other "_to_" link names such as
/// "nav_to_content_tbl" and "folder_to_xml_tbl".
/// </summary>
[LinkerClass]
public static class PageToObject
{
    public static string TableName { get { return "page_to_object"; } }

    public static PageToObjectQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new PageToObjectQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class PermissionsTbl
{
    public static string TableName { get { return "permissions_tbl"; } }

    public static PermissionsTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new PermissionsTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class SaveTbl
{
    public static string TableName { get { return "save_tbl"; } }

    public static SaveTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new SaveTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The class name capitalises "Map", but the table string "sitemap" is one lower-case word.
/// </summary>
[LinkerClass]
public static class SiteMap
{
    public static string TableName { get { return "sitemap"; } }

    public static SiteMapQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new SiteMapQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class TaggedObjectTbl
{
    public static string TableName { get { return "tagged_object_tbl"; } }

    public static TaggedObjectTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaggedObjectTblQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class TaxonomyItemTbl
{
    public static string TableName { get { return "taxonomy_item_tbl"; } }

    public static TaxonomyItemTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new TaxonomyItemTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// The four url alias names start with "urlalias" and have no underscore inside it. Only
/// "urlaliasmanual_tbl" adds a "_tbl" suffix.
/// </summary>
[LinkerClass]
public static class UrlAliasCharReplace
{
    public static string TableName { get { return "urlaliascharreplace"; } }

    public static UrlAliasCharReplaceQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UrlAliasCharReplaceQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class UrlAliasConfig
{
    public static string TableName { get { return "urlaliasconfig"; } }

    public static UrlAliasConfigQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UrlAliasConfigQueryBuilder(siteVersion);
    }
}

[LinkerClass]
public static class UrlAliasManualTbl
{
    public static string TableName { get { return "urlaliasmanual_tbl"; } }

    public static UrlAliasManualTblQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UrlAliasManualTblQueryBuilder(siteVersion);
    }
}

/// <summary>
/// This is the last table class, and its string matches Names.urlaliasmapping.
/// </summary>
[LinkerClass]
public static class UrlAliasMapping
{
    public static string TableName { get { return "urlaliasmapping"; } }

    public static UrlAliasMappingQueryBuilder CreateQueryBuilder(Jallavik.FileSync.Common.VersionDetail siteVersion)
    {
        return new UrlAliasMappingQueryBuilder(siteVersion);
    }
}

    /// <summary>
    /// Holds the same table names as const fields, so they can appear where only constant
    /// expressions are allowed, such as switch case labels and attribute arguments. Const values
    /// are copied into calling assemblies at compile time, so a change here reaches other
    /// assemblies only after they are rebuilt.
    /// </summary>
    public static class Names
    {
        /// <summary>
        /// Each identifier is spelled exactly like its value, so nameof(Names.content_folder_tbl)
        /// and Names.content_folder_tbl give the same string. Keep the two equal when renaming,
        /// since code may rely on either form.
        /// </summary>
        public const string content_folder_tbl = "content_folder_tbl";
        public const string folder_to_template_tbl = "folder_to_template_tbl";
        /// <summary>
        /// The order of these constants differs from the order of the classes above. To pair a
        /// constant with its class, match on the string value, not on position.
        /// </summary>
        public const string content = "content";
        public const string content_edit = "content_edit";
        public const string save_tbl = "save_tbl";
        public const string form_tbl = "form_tbl";
        public const string assetdatatable = "assetdatatable";
        public const string assetrevisiontable = "assetrevisiontable";
        public const string content_meta_tbl = "content_meta_tbl";
        public const string approval_status_tbl = "approval_status_tbl";
        public const string edit_meta_tbl = "edit_meta_tbl";
        public const string library = "library";
        public const string library_folder_tbl = "library_folder_tbl";
        public const string custom_field_folder_tbl = "custom_field_folder_tbl";
        public const string folder_to_xml_tbl = "folder_to_xml_tbl";
        public const string approval_tbl = "approval_tbl";
        public const string permissions_tbl = "permissions_tbl";
        public const string sitemap = "sitemap";
        public const string folder_taxonomy_tbl = "folder_taxonomy_tbl";
        public const string object_tags_tbl = "object_tags_tbl";
        public const string tagged_object_tbl = "tagged_object_tbl";
        /// <summary>
        /// The only url alias name with a "_tbl" suffix. Its siblings urlaliasconfig,
        /// urlaliasmapping and urlaliascharreplace follow a few lines below.
        /// </summary>
        public const string urlaliasmanual_tbl = "urlaliasmanual_tbl";
        public const string dynamic_data_tbl = "dynamic_data_tbl";
        public const string taxonomy_item_tbl = "taxonomy_item_tbl";
        public const string page_to_object = "page_to_object";
        public const string urlaliasconfig = "urlaliasconfig";
        public const string urlaliasmapping = "urlaliasmapping";
        public const string urlaliascharreplace = "urlaliascharreplace";
        public const string folder_flag_tbl = "folder_flag_tbl";
        public const string action_request_email_tbl = "action_request_email_tbl";
        public const string board_tbl = "board_tbl";
        public const string language_type = "language_type";
        public const string libtype = "libtype";
        public const string metadata_type = "metadata_type";
        public const string permission_desc = "permission_desc";
        public const string task_change_type = "task_change_type";
        public const string task_type_tbl = "task_type_tbl";
        public const string tax_class_tbl = "tax_class_tbl";
        public const string taxonomy_tbl = "taxonomy_tbl";
        public const string todolist = "todolist";
        public const string usergroups = "usergroups";
        public const string users = "users";
        public const string xml_collection_tbl = "xml_collection_tbl";
        public const string catalog_entry_tbl = "catalog_entry_tbl";
        public const string catalog_type_attribute_tbl = "catalog_type_attribute_tbl";
        public const string cms_audit_tbl = "cms_audit_tbl";
        /// <summary>
        /// No "_tbl" suffix. The constant and the Externalcontenttype.TableName literal must stay
        /// identical, because nothing in the code links them.
        /// </summary>
        public const string externalcontenttype = "externalcontenttype";
        public const string index_config = "index_config";
        public const string localizationjobfiletable = "localizationjobfiletable";
        public const string localizationjobtable = "localizationjobtable";
        public const string localizationskeletontable = "localizationskeletontable";
        public const string menu_tbl = "menu_tbl";
        public const string nav_stage_tbl = "nav_stage_tbl";
        public const string nav_tbl = "nav_tbl";
        public const string price_tbl = "price_tbl";
        public const string tag_tbl = "tag_tbl";
        public const string tasks = "tasks";
        public const string todoitem = "todoitem";
        public const string action_request_tbl = "action_request_tbl";
        public const string catalog_attribute_tbl = "catalog_attribute_tbl";
        public const string catalog_entry_member_subscription_tbl = "catalog_entry_member_subscription_tbl";
        public const string comments_tbl = "comments_tbl";
        public const string favorites_tbl = "favorites_tbl";
        public const string folder_meta_tbl = "folder_meta_tbl";
        public const string form_validation = "form_validation";
        public const string form_validation_edit = "form_validation_edit";
        public const string index_text = "index_text";
        public const string localizationtargettable = "localizationtargettable";
        public const string media_default_tbl = "media_default_tbl";
        public const string menu_to_item_tbl = "menu_to_item_tbl";
        public const string messageboard_tbl = "messageboard_tbl";
        public const string micromessage_tbl = "micromessage_tbl";
        public const string nav_to_content_stage_tbl = "nav_to_content_stage_tbl";
        public const string nav_to_content_tbl = "nav_to_content_tbl";
        public const string passwordhistory_tbl = "passwordhistory_tbl";
        public const string preapproval_tbl = "preapproval_tbl";
        public const string save_meta_tbl = "save_meta_tbl";
        public const string tag_statistics_tbl = "tag_statistics_tbl";
        public const string taxonomy_children_tbl = "taxonomy_children_tbl";
        public const string taxonomy_config_tbl = "taxonomy_config_tbl";
        public const string taxonomy_sync_tbl = "taxonomy_sync_tbl";
        public const string todoitemassignment = "todoitemassignment";
        public const string user_permission = "user_permission";
        public const string user_to_board = "user_to_board";
        public const string user_to_group_tbl = "user_to_group_tbl";
        public const string watch_tbl = "watch_tbl";
        public const string xml_index = "xml_index";
        /// <summary>
        /// From here on the constants follow yet another order. Adding a table means adding its
        /// constant anywhere in this list as well as a new class above.
        /// </summary>
        public const string templates_tbl = "templates_tbl";
        public const string content_rating_tbl = "content_rating_tbl";
        public const string content_statistics_tbl = "content_statistics_tbl";
        public const string coupon_application_tbl = "coupon_application_tbl";
        public const string custompropertyobject_tbl = "custompropertyobject_tbl";
        public const string share_sync_tbl = "share_sync_tbl";
        public const string sync_resolve_tbl = "sync_resolve_tbl";
        public const string subscriptions_tbl = "subscriptions_tbl";
        public const string email_messages_tbl = "email_messages_tbl";
        public const string email_from_tbl = "email_from_tbl";
        public const string localizationobjecttable = "localizationobjecttable";
        public const string flag_def_tbl = "flag_def_tbl";
        public const string flag_item_tbl = "flag_item_tbl";
        public const string flag_object_tbl = "flag_object_tbl";
        public const string cmspackage_tbl = "cmspackage_tbl";
        public const string user_default_preference_tbl = "user_default_preference_tbl";
        public const string users_pref_tbl = "users_pref_tbl";
        public const string dynamic_definition_tbl = "dynamic_definition_tbl";
        public const string customproperty_tbl = "customproperty_tbl";
        public const string custompropertyvalue_tbl = "custompropertyvalue_tbl";
        public const string blog_roll_tbl = "blog_roll_tbl";
        public const string blogs_tbl = "blogs_tbl";
        public const string messageboardmoderation_tbl = "messageboardmoderation_tbl";
        public const string category_tbl = "category_tbl";
        public const string community_group_tbl = "community_group_tbl";
        public const string form_validation_history = "form_validation_history";
        public const string forum_tbl = "forum_tbl";
        /// <summary>
        /// The last constant. A new table class needs a matching entry in this list to keep the two
        /// sets of names in step.
        /// </summary>
        public const string attachment_tbl = "attachment_tbl";
    } // End Names class

    } // End Tables class
} // End clss namespace

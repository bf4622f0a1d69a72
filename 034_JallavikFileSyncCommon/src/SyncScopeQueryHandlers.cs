/*
 * Database query handlers that each run one stored procedure and turn its rows into content,
 * folder, user or group entities for the taxonomy, UGC and package sync scopes. The generic base
 * keeps the procedure name given to its constructor and rejects a null parameter. It appends the
 * package XML parameter whenever a subclass's GetPackageXml yields a value, feeds the service
 * performance counters and hands each reader to a new DBValueParser. Each concrete handler names
 * its procedure and overrides ParseRecordSetToEntity, mapping a row with ParseContent, with
 * ParseFolder or by reading a single id column.
 */
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// What the query handlers of a sync scope's entities share: the performance counters, the
    /// row parser, the package XML parameter (@p_CmsPackageDetail, as the menu scope's handler
    /// sends it) and the columns of the content, folder, user and group rows.
    /// </summary>
    public abstract class SyncScopeQueryHandler<R, P, RT> : QueryStoredProcHandler<R, P, RT, DBValueParser>
        where R : QueryResult<RT>, new() where P : QueryParameter where RT : new()
    {
        /// <summary>
        /// This is set once by the constructor and returned by StoredProcedureName.
        /// </summary>
        private readonly string _storedProcedureName;

        protected SyncScopeQueryHandler(string storedProcedureName)
        {
            _storedProcedureName = storedProcedureName;
        }

        /// <summary>The package XML of the parameter, or null where the scope takes none.</summary>
        protected virtual string GetPackageXml(P parameter)
        {
            // The default sends no package XML. The UGC handlers keep this default, while the
            // taxonomy and package handlers return their parameter's PackageXML.
            return null;
        }

        protected override ValidationResult ValidateParameter(P parameter)
        {
            // The base check runs first, and its failure is returned unchanged. Only when it does
            // not fail is a null parameter rejected here.
            ValidationResult validationResult = base.ValidateParameter(parameter);
            if (validationResult == ValidationResult.Fail)
            {
                return validationResult;
            }
            return parameter == null ? ValidationResult.Fail : ValidationResult.Pass;
        }

        protected override List<StoredProcParam> GetStoredProcParameters(P parameter)
        {
            List<StoredProcParam> listOfParams = base.GetStoredProcParameters(parameter);
            string packageXml = GetPackageXml(parameter);
            // Only null suppresses the parameter; an empty string is still sent as
            // @p_CmsPackageDetail. The parameter is added after whatever parameters the base
            // lists.
            if (packageXml != null)
            {
                listOfParams.Add(new StoredProcParam { DatabaseType = DbType.Xml, Direction = ParameterDirection.Input, Name = "@p_CmsPackageDetail", Value = packageXml });
            }
            return listOfParams;
        }

        public override R Execute(P parameter)
        {
            // This hands the call to the base class's shared execution, which uses this handler's
            // overrides.
            return InternalExecute(parameter);
        }

        protected override string StoredProcedureName
        {
            get { return _storedProcedureName; }
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            // The exception is counted in the service-wide counters of
            // JallavikWinServicePerfCounters.Default.
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void HandleFinallyClauseInExecution()
        {
            // One database read operation is counted each time the base runs this hook.
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            // A fresh parser wraps each reader the base passes in.
            return new DBValueParser(reader);
        }

        /// <summary>The folder columns: folder_id, folder_path and the parent ids of folder_idlist (the folder itself and non-positive ids left out).</summary>
        protected static void ParseFolder(FolderContentCriteriaBase entity, DBValueParser parser)
        {
            entity.FolderId = parser.ParseNativeLongValue("folder_id");
            entity.FolderPath = parser.ParseStringValue("folder_path");
            // ParentFolderIds is assigned before folder_idlist is checked, so the entity ends with
            // a list, possibly empty, and never with null.
            entity.ParentFolderIds = new List<long>();
            string idList = parser.ParseStringValue("folder_idlist");
            if (string.IsNullOrEmpty(idList))
            {
                return;
            }
            // Each comma-separated entry is trimmed and kept only if it parses as a positive long
            // other than the folder's own id. With folder_id 45, "12, 3,0,45,x" gives [12, 3].
            foreach (string value in idList.Split(','))
            {
                long id;
                if (long.TryParse(value.Trim(), out id) && id > 0 && id != entity.FolderId)
                {
                    entity.ParentFolderIds.Add(id);
                }
            }
        }

        /// <summary>The content columns, as the menu scope's handler reads them.</summary>
        protected static void ParseContent(ContentSyncCriteria entity, DBValueParser parser)
        {
            entity.AssetID = parser.ParseStringValue("AssetId");
            entity.AssetVersion = parser.ParseStringValue("AssetVersion");
            entity.ContentId = parser.ParseNativeLongValue("content_id");
            entity.ContentLanguage = parser.ParseNativeIntValue("content_language");
            entity.IsAsset = parser.ParseNativeBoolValue("IsAsset");
            // When LibraryType is null, FileFolderType becomes null. Otherwise
            // EnumHelper.ParseFolderToSync maps the number.
            int? libraryType = parser.ParseIntValue("LibraryType");
            entity.FileFolderType = libraryType.HasValue ? EnumHelper.ParseFolderToSync(libraryType.Value) : null;
            entity.FileRelativeUrl = parser.ParseStringValue("FileRelativeUrl");
            // The folder columns are read from the same row, filling FolderId, FolderPath and
            // ParentFolderIds of the content entity.
            ParseFolder(entity, parser);
        }
    }

    /// <summary>
    /// The taxonomy handlers share GetEntitiesForTaxonomyScopeParameter and pass its PackageXML.
    /// Each row becomes a new entity that replaces the ref argument; here it is filled through
    /// ParseContent.
    /// </summary>
    public class GetContentsForTaxonomyScopeHandler : SyncScopeQueryHandler<GetContentsForTaxonomyScopeResult, GetEntitiesForTaxonomyScopeParameter, ContentFilterEntity>
    {
        public GetContentsForTaxonomyScopeHandler() : base("sync_GetContentsForTaxonomyScope") { }
        protected override string GetPackageXml(GetEntitiesForTaxonomyScopeParameter parameter) { return parameter.PackageXML; }
        protected override void ParseRecordSetToEntity(ref ContentFilterEntity entity, DBValueParser parser) { entity = new ContentFilterEntity(); ParseContent(entity, parser); }
    }

    /// <summary>
    /// Only user_id is read from each row.
    /// </summary>
    public class GetUsersForTaxonomyScopeHandler : SyncScopeQueryHandler<GetUsersForTaxonomyScopeResult, GetEntitiesForTaxonomyScopeParameter, UserFilterEntity>
    {
        public GetUsersForTaxonomyScopeHandler() : base("sync_GetUsersForTaxonomyScope") { }
        protected override string GetPackageXml(GetEntitiesForTaxonomyScopeParameter parameter) { return parameter.PackageXML; }
        protected override void ParseRecordSetToEntity(ref UserFilterEntity entity, DBValueParser parser) { entity = new UserFilterEntity { UserId = parser.ParseNativeLongValue("user_id") }; }
    }

    public class GetGroupsForTaxonomyScopeHandler : SyncScopeQueryHandler<GetGroupsForTaxonomyScopeResult, GetEntitiesForTaxonomyScopeParameter, GroupFilterEntity>
    {
        public GetGroupsForTaxonomyScopeHandler() : base("sync_GetGroupsForTaxonomyScope") { }
        protected override string GetPackageXml(GetEntitiesForTaxonomyScopeParameter parameter) { return parameter.PackageXML; }
        /// <summary>
        /// group_id is read with ParseLongValue, while the user handlers read user_id with
        /// ParseNativeLongValue.
        /// </summary>
        protected override void ParseRecordSetToEntity(ref GroupFilterEntity entity, DBValueParser parser) { entity = new GroupFilterEntity { GroupId = parser.ParseLongValue("group_id") }; }
    }

    /// <summary>
    /// The UGC handlers take no package XML, so only the base's parameters reach the procedure.
    /// </summary>
    public class GetContentsForUGCScopeHandler : SyncScopeQueryHandler<GetContentsForUGCScopeResult, GetContentsForUGCScopeParameter, ContentFilterEntity>
    {
        public GetContentsForUGCScopeHandler() : base("sync_GetContentsForUGCScope") { }
        protected override void ParseRecordSetToEntity(ref ContentFilterEntity entity, DBValueParser parser) { entity = new ContentFilterEntity(); ParseContent(entity, parser); }
    }

    public class GetUsersForUGCScopeHandler : SyncScopeQueryHandler<GetUsersForUGCScopeResult, GetUsersForUGCScopeParameter, UserFilterEntity>
    {
        public GetUsersForUGCScopeHandler() : base("sync_GetUsersForUGCScope") { }
        protected override void ParseRecordSetToEntity(ref UserFilterEntity entity, DBValueParser parser) { entity = new UserFilterEntity { UserId = parser.ParseNativeLongValue("user_id") }; }
    }

    public class GetGroupsForUGCScopeHandler : SyncScopeQueryHandler<GetGroupsForUGCScopeResult, GetGroupsForUGCScopeParameter, GroupFilterEntity>
    {
        public GetGroupsForUGCScopeHandler() : base("sync_GetGroupsForUGCScope") { }
        protected override void ParseRecordSetToEntity(ref GroupFilterEntity entity, DBValueParser parser) { entity = new GroupFilterEntity { GroupId = parser.ParseLongValue("group_id") }; }
    }

    /// <summary>
    /// Package content rows use the full content mapping, folder columns included.
    /// </summary>
    public class GetPackageContentsHandler : SyncScopeQueryHandler<GetPackageContentsResult, GetPackageContentsParameter, PackageContentsEntity>
    {
        public GetPackageContentsHandler() : base("sync_GetPackageContents") { }
        protected override string GetPackageXml(GetPackageContentsParameter parameter) { return parameter.PackageXML; }
        protected override void ParseRecordSetToEntity(ref PackageContentsEntity entity, DBValueParser parser) { entity = new PackageContentsEntity(); ParseContent(entity, parser); }
    }

    /// <summary>
    /// Library rows are parsed with the same content mapping as package contents.
    /// </summary>
    public class GetPackageLibraryHandler : SyncScopeQueryHandler<GetPackageLibraryResult, GetPackageLibraryParameter, PackageLibraryEntity>
    {
        public GetPackageLibraryHandler() : base("sync_GetPackageLibrary") { }
        protected override string GetPackageXml(GetPackageLibraryParameter parameter) { return parameter.PackageXML; }
        protected override void ParseRecordSetToEntity(ref PackageLibraryEntity entity, DBValueParser parser) { entity = new PackageLibraryEntity(); ParseContent(entity, parser); }
    }

    /// <summary>
    /// Folder rows fill only folder_id, folder_path and the filtered parent ids.
    /// </summary>
    public class GetPackageFoldersHandler : SyncScopeQueryHandler<GetPackageFoldersResult, GetPackageFoldersParameter, PackageFoldersEntity>
    {
        public GetPackageFoldersHandler() : base("sync_GetPackageFolders") { }
        protected override string GetPackageXml(GetPackageFoldersParameter parameter) { return parameter.PackageXML; }
        protected override void ParseRecordSetToEntity(ref PackageFoldersEntity entity, DBValueParser parser) { entity = new PackageFoldersEntity(); ParseFolder(entity, parser); }
    }
}

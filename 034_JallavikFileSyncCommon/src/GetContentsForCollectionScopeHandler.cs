/*
 * Queries sync_GetContentsForCollectionScope with the caller's package XML and turns each returned
 * row into a ContentFilterEntity. The class only fills in hooks of QueryStoredProcHandler: the
 * parameter checks, the extra XML parameter, the record parser, the row mapping and the perf
 * counter updates. Execute hands the whole run to the base InternalExecute. The menu-scope handler
 * matches it except for the procedure name and its parameter and result types.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    public class GetContentsForCollectionScopeHandler : QueryStoredProcHandler<Jallavik.FileSync.Common.GetContentsForCollectionScopeResult, Jallavik.FileSync.Common.GetEntitiesForCollectionScopeParameter, Jallavik.FileSync.Common.ContentFilterEntity, Jallavik.FileSync.Common.DBValueParser>
    {
        protected override ValidationResult ValidateParameter(GetEntitiesForCollectionScopeParameter parameter)
        {
            // The base checks run first, and a Fail from them is returned unchanged. PackageXML is
            // checked only after they pass, and an empty string fails just as null does.
            ValidationResult validationResult = base.ValidateParameter(parameter);

            if (validationResult == ValidationResult.Fail)
            {
                return validationResult;
            }

            if (parameter == null)
            {
                DebugWriter.WriteLine("parameter cannot be NULL");
                return ValidationResult.Fail;
            }
            
            if (string.IsNullOrEmpty(parameter.PackageXML))
            {
                DebugWriter.WriteLine("PackageXML cannot be NULL");
                return ValidationResult.Fail;
            }

            return ValidationResult.Pass;
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            // Both counters live on the static JallavikWinServicePerfCounters.Default instance, so
            // every handler here adds to the same service-wide totals.
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void HandleFinallyClauseInExecution()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
        }

        protected override void ParseRecordSetToEntity(ref ContentFilterEntity entity, DBValueParser parser)
        {
            // A new entity is assigned through the ref parameter, so anything the caller passed in
            // is replaced rather than filled.
            entity = new ContentFilterEntity();

            entity.AssetID = parser.ParseStringValue("AssetId");
            entity.AssetVersion = parser.ParseStringValue("AssetVersion");
            entity.ContentId = parser.ParseNativeLongValue("content_id");
            entity.ContentLanguage = parser.ParseNativeIntValue("content_language");
            entity.FolderId = parser.ParseNativeLongValue("folder_id");
            entity.FolderPath = parser.ParseStringValue("folder_path");
            entity.IsAsset = parser.ParseNativeBoolValue("IsAsset");

            entity.FileFolderType = EnumHelper.ParseFolderToSync(parser.ParseIntValue("LibraryType").Value);
            entity.FileRelativeUrl = parser.ParseStringValue("FileRelativeUrl");
            entity.ParentFolderIds = new List<long>();

            // folder_idlist holds comma-separated folder ids. It becomes ParentFolderIds without
            // the row's own folder and without any part that is zero, negative or not a number.
            // For example, with folder_id 7, the text "5, 7,,x,3" gives [5, 3]. Duplicates are
            // kept, so "5,5" gives [5, 5].
            string rawParentFolderIdValue = parser.ParseStringValue("folder_idlist");

            if (!string.IsNullOrEmpty(rawParentFolderIdValue) && rawParentFolderIdValue.Length > 0)
            {
                long valueToAdd = 0;

                if (rawParentFolderIdValue.IndexOf(',') > -1)
                {
                    var values = rawParentFolderIdValue.Split(',');

                    for (var index = 0; index < values.Length; index++)
                    {
                        if (!string.IsNullOrEmpty(values[index]) && values[index].Trim().Length > 0 && long.TryParse(values[index].Trim(), out valueToAdd))
                        {
                            if ((valueToAdd != entity.FolderId) && valueToAdd > 0)
                            {
                                entity.ParentFolderIds.Add(valueToAdd);
                            }
                        }
                    }
                }
                else
                {
                    // Without a comma the whole string is treated as one id, so "7" for folder 7
                    // leaves the list empty.
                    if (long.TryParse(rawParentFolderIdValue, out valueToAdd))
                    {
                        if ((valueToAdd != entity.FolderId) && valueToAdd > 0)
                        {
                            entity.ParentFolderIds.Add(valueToAdd);
                        }
                    }
                }
            }
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }

        protected override List<StoredProcParam> GetStoredProcParameters(GetEntitiesForCollectionScopeParameter parameter)
        {
            // The package XML is appended to the list the base returns rather than replacing it,
            // so any parameters the base supplies are still sent alongside the xml-typed input.
            List<StoredProcParam> listOfParams = base.GetStoredProcParameters(parameter);

            StoredProcParam spPackageXML = new StoredProcParam();
            spPackageXML.DatabaseType = DbType.Xml;
            spPackageXML.Direction = ParameterDirection.Input;
            spPackageXML.Name = "@p_CmsPackageDetail";
            spPackageXML.Value = parameter.PackageXML;
            listOfParams.Add(spPackageXML);

            return listOfParams;
        }

        public override GetContentsForCollectionScopeResult Execute(GetEntitiesForCollectionScopeParameter parameter)
        {           
            return this.InternalExecute(parameter);
        }

        protected override string StoredProcedureName
        {
            get { return "sync_GetContentsForCollectionScope"; }
        }
    }
}

/*
 * Queries sync_GetContentsForMenuScope with the caller's package XML and maps each returned row to
 * a ContentFilterEntity. It works only through QueryStoredProcHandler overrides: validation, one
 * extra xml parameter, creating a DBValueParser over the reader, row mapping and perf counter
 * increments. Execute passes straight to the base InternalExecute. The row mapping, including how
 * parent folder ids are split, matches the collection-scope handler line for line.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    public class GetContentsForMenuScopeHandler : QueryStoredProcHandler<Jallavik.FileSync.Common.GetContentsForMenuScopeResult, Jallavik.FileSync.Common.GetEntitiesForMenuScopeParameter, Jallavik.FileSync.Common.ContentFilterEntity, Jallavik.FileSync.Common.DBValueParser>
    {
        protected override ValidationResult ValidateParameter(GetEntitiesForMenuScopeParameter parameter)
        {
            // A Fail from the base validation is returned as is, before the null and PackageXML
            // checks. Empty PackageXML is rejected as well as null.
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
            // Exceptions and reads are counted on the shared static counter instance, not per
            // handler.
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void HandleFinallyClauseInExecution()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
        }

        protected override void ParseRecordSetToEntity(ref ContentFilterEntity entity, DBValueParser parser)
        {
            // The ref argument is overwritten with a new entity, so the caller receives a new
            // object for every row.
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

            // The comma-separated folder_idlist is parsed into ParentFolderIds. Blank and
            // non-numeric parts, values of zero or below, and the row's own folder_id are dropped.
            // For example, with folder_id 4, "4,9, 12,,0" yields [9, 12]. Repeated ids are not
            // removed.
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
                    // A list with no comma is parsed as a single id, so "9" for folder 9 adds
                    // nothing.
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

        protected override List<StoredProcParam> GetStoredProcParameters(GetEntitiesForMenuScopeParameter parameter)
        {
            // The package XML is added after the base parameters. The procedure receives it as an
            // xml input named @p_CmsPackageDetail.
            List<StoredProcParam> listOfParams = base.GetStoredProcParameters(parameter);

            StoredProcParam spPackageXML = new StoredProcParam();
            spPackageXML.DatabaseType = DbType.Xml;
            spPackageXML.Direction = ParameterDirection.Input;
            spPackageXML.Name = "@p_CmsPackageDetail";
            spPackageXML.Value = parameter.PackageXML;
            listOfParams.Add(spPackageXML);

            return listOfParams;
        }

        public override GetContentsForMenuScopeResult Execute(GetEntitiesForMenuScopeParameter parameter)
        {           
            return this.InternalExecute(parameter);
        }

        protected override string StoredProcedureName
        {
            get { return "sync_GetContentsForMenuScope"; }
        }
    }
}

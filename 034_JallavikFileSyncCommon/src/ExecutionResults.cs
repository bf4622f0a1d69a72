/*
 * Declares one result enum per stored-procedure handler. Each enum names a single member,
 * UnParseable at -25, inside the procedures' own range of -1 to -25 that DbCallResults gives. A
 * result's GetExecutionResult, as IsContentSyncableResult shows with its own enum, parses the raw
 * code into such an enum and falls back to UnParseable when parsing fails.
 */
namespace Jallavik.FileSync.Common
{
	// Execution-result enums of the stored-procedure handlers, in the style of synctypeutils.cs:
	// the handlers only tell a parsed code from UnParseable (-25).
	public enum BulkNonQueryStoredProcSampleExecutionResult
	{
		/// <summary>
		/// The same -25 in every enum, so a comparison with UnParseable means the same thing
		/// whichever handler produced the code.
		/// </summary>
		UnParseable = -25,
	}

	public enum CheckFolderIdExistenceExecutionResult
	{
		/// <summary>
		/// Enum.TryParse also accepts a numeric text that no member names, so these enums can hold
		/// any code the procedure returns, not only -25.
		/// </summary>
		UnParseable = -25,
	}

	public enum CreateTrackingDependentObjectsExecutionResult
	{
		UnParseable = -25,
	}

	public enum GenericExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetAliasTargetDetailsExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetAssetDetailFromUrlExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetContentDependentMetadataDetailExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetContentDetailExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetContentRelUrlExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetContentsForCollectionScopeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetContentsForMenuScopeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetContentsForTaxonomyScopeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetContentsForUGCScopeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetDependentContentDetailExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetGroupsForTaxonomyScopeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetGroupsForUGCScopeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetLibraryDetailFromUrlExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetPackageContentsExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetPackageExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetPackageFoldersExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetPackageLibraryExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetParentFoldersExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetUrlEntityTypeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetUsersForTaxonomyScopeExecutionResult
	{
		UnParseable = -25,
	}

	public enum GetUsersForUGCScopeExecutionResult
	{
		UnParseable = -25,
	}

}

namespace Jallavik.FileSync.Common
{
	using System;
	using System.Runtime.Serialization;

	/// <summary>
	/// Resut of SyncServices.UpdateOtherSyncProfiles that returns a result of UpdateOtherScopesFromJallavikScopeEntity class.
	/// </summary>
	[Serializable]
	[DataContract]
	public class UpdateOtherScopesFromJallavikScopeResult : NonQueryResult<UpdateOtherScopesFromJallavikScopeEntity>
	{
		/// <summary>Converts the raw value to an UpdateOtherScopesFromJallavikScopeExecutionResult enum.</summary>
		/// <returns>UpdateOtherScopesFromJallavikScopeExecutionResult enum</returns>
		public UpdateOtherScopesFromJallavikScopeExecutionResult GetExecutionResult()
		{
			UpdateOtherScopesFromJallavikScopeExecutionResult myStatus;

			// The raw integer is parsed by its decimal text, so a defined numeric value maps to
			// its member; Enum.TryParse also accepts undefined numbers, so only a failed parse
			// falls back to UnParseable.
			if (Enum.TryParse<UpdateOtherScopesFromJallavikScopeExecutionResult>(RawExecutionResult.ToString(), true, out myStatus))
			{
				return myStatus;
			}
			return UpdateOtherScopesFromJallavikScopeExecutionResult.UnParseable;
		}
	}
}

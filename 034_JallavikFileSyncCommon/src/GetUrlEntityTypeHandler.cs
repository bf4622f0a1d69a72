/*
 * Asks sync_GetUrlEntityType what kind of entity a link URL points to, reading a name and an
 * EntityType value per record, and caches answers per connection and URL for about a minute.
 * EntityTypeValueParser extends DBValueParser with a reader for the enum column, and
 * GetRecordParser hands it to the base handler. Execute purges entries older than a minute on each
 * call, then serves a hit or runs InternalExecute and stores the result.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using System.Collections.Concurrent;

namespace Jallavik.FileSync.Common
{
	#region EntityTypeValueParser

	//EntityTypeValueParser needed since returned value is an Int32
	//but we have the EntityType as an enumeration with a different underlying
	//type.
	public class EntityTypeValueParser : DBValueParser
	{
		public EntityTypeValueParser(IDataReader dataReader)
			: base(dataReader) { }

		/// <summary>
		/// A result set without the column yields Unknown instead of a read; otherwise the value
		/// from HandleNullEnumValue is cast straight to the enum, and such a cast accepts numbers
		/// no member defines.
		/// </summary>
		public GetUrlEntityTypeEntity.EntityType ParseEntityTypeValue(string columnName)
		{
			if (!DbColumnExists(columnName))
			{
				return GetUrlEntityTypeEntity.EntityType.Unknown;
			}

			return (GetUrlEntityTypeEntity.EntityType)this.HandleNullEnumValue(
				columnName,
				3,
				0);
		}
	}

	#endregion

	/// <summary>
	/// Service Stored Procedure Handler to get Url Entity Type.
	/// Uses Stored Procedure = sync_GetUrlEntityType.
	/// </summary>
	public class GetUrlEntityTypeHandler : QueryStoredProcHandler<GetUrlEntityTypeResult, GetUrlEntityTypeParameter, GetUrlEntityTypeEntity, EntityTypeValueParser>
	{
		/* STORED PROCEDURE OUTPUT COLUMNS */
		private const string EntityNameColumnName = "entity_type_name";
		private const string EntityTypeValueColumnName = "entity_type";

		/// <summary>
		/// Beyond base validation and the null check, only LinkUrl is required, and only null or
		/// empty fails, so whitespace passes.
		/// </summary>
		protected override ValidationResult ValidateParameter(GetUrlEntityTypeParameter parameter)
		{
			//Get Base Class Validation Status
			ValidationResult baseValidationResult = base.ValidateParameter(parameter);
			if (baseValidationResult == ValidationResult.Fail)
			{
				return baseValidationResult;
			}

			if (parameter == null)
			{
				DebugWriter.WriteLine("parameter cannot be NULL");
				return ValidationResult.Fail;
			}

			if (String.IsNullOrEmpty(parameter.LinkUrl))
			{
				DebugWriter.WriteLine("LinkUrl cannot be NULL or BLANK");
				return ValidationResult.Fail;
			}

			//Everything is OK.
			return ValidationResult.Pass;
		}

		protected override void IncrementExceptionsGeneratedPerfCounter()
		{
			JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
		}

		protected override void HandleFinallyClauseInExecution()
		{
			JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
		}

		protected override void ParseRecordSetToEntity(ref GetUrlEntityTypeEntity entity, EntityTypeValueParser parser)
		{
			entity.EntityName = parser.ParseStringValue(EntityNameColumnName);
			entity.EntityTypeValue = parser.ParseEntityTypeValue(EntityTypeValueColumnName);
		}

		protected override EntityTypeValueParser GetRecordParser(IDataReader reader)
		{
			return new EntityTypeValueParser(reader);
		}

		protected override List<StoredProcParam> GetStoredProcParameters(GetUrlEntityTypeParameter parameter)
		{
			var parameters = base.GetStoredProcParameters(parameter);

			//Set Stored Procedure Parameters.
			var linkUrlParam = new StoredProcParam();
			linkUrlParam.DatabaseType = DbType.String;
			linkUrlParam.Direction = ParameterDirection.Input;
			linkUrlParam.Name = "@url";
			linkUrlParam.Value = parameter.LinkUrl;
			parameters.Add(linkUrlParam);

			return parameters;
		}

		public override GetUrlEntityTypeResult Execute(GetUrlEntityTypeParameter parameter) {
			DateTime expiretime = DateTime.UtcNow.AddMinutes(-1);
			Tuple<GetUrlEntityTypeResult, DateTime> results;

			// Purging runs before the lookup on every call: with a cutoff one minute back, an
			// entry stored at 10:00:00 is served at 10:00:40 but removed by a call at 10:01:10.
			foreach (var expire in _internalCache.Where(t => t.Value.Item2 < expiretime)) {
				_internalCache.TryRemove(expire.Key, out results);
			}

			// The parameter must not be null here, since its members build the key before
			// InternalExecute runs; keys look like Main::/news/item.aspx, so the same URL on
			// another connection is cached apart.
			var key = parameter.ConnectionStringName + "::" + parameter.LinkUrl;
			results = null;

			// Whatever InternalExecute returns is stored; if another thread added the key
			// meanwhile, its entry is overwritten by this one.
			if (!_internalCache.TryGetValue(key, out results)) {
				results = new Tuple<GetUrlEntityTypeResult, DateTime>(InternalExecute(parameter), DateTime.UtcNow);
				_internalCache.AddOrUpdate(key, results, (oldkey, oldvalue) => results);
			}

			return results.Item1;
		}

		/// <summary>
		/// Static and shared by all instances; each value pairs a result with its UTC fetch time,
		/// which the purge at the top of Execute compares with the cutoff.
		/// </summary>
		static private ConcurrentDictionary<string, Tuple<GetUrlEntityTypeResult, DateTime>> _internalCache = new ConcurrentDictionary<string, Tuple<GetUrlEntityTypeResult, DateTime>>();

		protected override string StoredProcedureName
		{
			get { return "sync_GetUrlEntityType"; }
		}
	}
}

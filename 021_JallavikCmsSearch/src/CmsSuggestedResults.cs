/*
 * Stores and loads suggested-result sets in SQL Server through stored procedures; each set has a
 * name, trigger phrases and an ordered list of results. Every public method opens its own
 * connection from the connection string read at construction. Reads go through the private Get,
 * which walks three result sets returned by one procedure call. Writes go through the private Add,
 * which runs inside a transaction that the caller supplies. Update deletes the set and re-adds it
 * in a single transaction, so either both steps happen or neither does. Column positions are
 * looked up by name once and kept in static fields shared by all instances.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Search
{
    public class CmsSuggestedResults : ISuggestedResults
    {
        /// <summary>
        /// Stored procedure names; every command in this class runs as CommandType.StoredProcedure
        /// against one of these.
        /// </summary>
        private const string ProcGetSuggestedResultSets = "get_search_suggestedresultsets";
        private const string ProcGetSuggestedResultSet = "get_search_suggestedresultset";
        private const string ProcAddSuggestedResultSet = "add_search_suggestedresultset";
        private const string ProcAddSuggestedResultSetPhrase = "add_search_suggestedresultphrase";
        private const string ProcAddSuggestedResult = "add_search_suggestedresult";
        private const string ProcDeleteSuggestedResultSet = "delete_search_suggestedresultset";
        private const string ProcUpdateSuggestedResultSet = "update_search_suggestedresultset";

        /// <summary>
        /// Column-position caches, filled lazily by the Get*Columns helpers from the first reader
        /// they see and reused after that. This works only while each procedure result set keeps
        /// the same column layout between calls.
        /// </summary>
        private static SuggestedResultSetOrdinals _suggestedResultSetOrdinals = null;
        private static SuggestedResultPhraseOrdinals _suggestedResultPhraseOrdinals = null;
        private static SuggestedResultOrdinals _suggestedResultOrdinals = null;

        /// <summary>
        /// Read once in the constructor; each public call then opens and disposes its own
        /// SqlConnection with it.
        /// </summary>
        private string _connectionString;

        public CmsSuggestedResults()
        {
            Initialize();
        }

        /// <summary>
        /// Takes the connection string from the current request information, so the database used
        /// is fixed when the instance is created.
        /// </summary>
        private void Initialize()
        {
            EkRequestInformation ekRequestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            _connectionString = ekRequestInfo.ConnectionString;
        }

        #region ISuggestedResults Members

        /// <summary>
        /// All set ids are read into listOfSets, and that reader is disposed before any Get call
        /// runs. A SqlConnection without multiple active result sets allows only one open reader at
        /// a time, and Get opens a second one on the same connection. With no sets, the method
        /// returns an empty list.
        /// </summary>
        public List<SuggestedResultSet> GetList(bool loadPublishedOnly = true)
        {
            List<SuggestedResultSet> synonymSetList = new List<SuggestedResultSet>();
            using (SqlConnection connection = new SqlConnection(_connectionString))
            {
                connection.Open();
                List<Guid> listOfSets = new List<Guid>();

                using (SqlCommand command = new SqlCommand(ProcGetSuggestedResultSets, connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            listOfSets.Add(reader.GetGuid(0));    
                        }
                    }
                }

                // One Get call per id, in the order the procedure returned them, all reusing the
                // one open connection.
                listOfSets.ForEach(setGuid => 
                                    synonymSetList.Add(
                                        Get(setGuid, null, connection, loadPublishedOnly)));
            }
            return synonymSetList;
        }

        /// <summary>
        /// Returns whatever Get builds. When no set matches, that is a new SuggestedResultSet with
        /// nothing filled in from the database, not null.
        /// </summary>
        public SuggestedResultSet GetItem(Guid setId, bool loadPublishedOnly = true)
        {
            SuggestedResultSet synonymSet = null;

            using (SqlConnection connection = new SqlConnection(_connectionString))
            {
                connection.Open();

                synonymSet = Get(setId, null, connection, loadPublishedOnly);
            }
            return synonymSet;
        }

        /// <summary>
        /// Looks the set up by phrase. Get lowercases the phrase, and Add stores phrases
        /// lowercased, so a lookup for "Shoes" matches a stored "shoes".
        /// </summary>
        public SuggestedResultSet GetItem(string phrase, bool loadPublishedOnly = true)
        {
            SuggestedResultSet synonymSet = null;

            using (SqlConnection connection = new SqlConnection(_connectionString))
            {
                connection.Open();

                synonymSet = Get(null, phrase, connection, loadPublishedOnly);
            }
            return synonymSet;
        }

        /// <summary>
        /// Runs the delete procedure on its own, with no explicit transaction.
        /// </summary>
        public void Delete (Guid id)
        {
            using (SqlConnection connection = new SqlConnection(_connectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand(ProcDeleteSuggestedResultSet, connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@setId", SqlDbType.UniqueIdentifier)).Value = id;
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Wraps the private Add in a transaction. On any exception the transaction is rolled back
        /// and the original exception is rethrown with its stack intact. The same instance is
        /// returned, now carrying the database-assigned set id and result ids.
        /// </summary>
        public SuggestedResultSet Add(SuggestedResultSet set)
        {
            using (SqlConnection connection = new SqlConnection(_connectionString))
            {
                connection.Open();

                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        Add(set, transaction);
                        transaction.Commit();
                    }
                    catch
                    {
                        transaction.Rollback();
                        throw;
                    }
                }
            }
            return set;
        }

        /// <summary>
        /// The delete and the re-insert share one transaction, so a failure in Add rolls the delete
        /// back as well. Because the set is re-inserted, set.Id and every result Id are overwritten
        /// with the values the add procedures return.
        /// </summary>
        public void Update(SuggestedResultSet set)
        {
            using (SqlConnection connection = new SqlConnection(_connectionString))
            {
                connection.Open();

                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        using (SqlCommand command = new SqlCommand(ProcDeleteSuggestedResultSet, connection, transaction))
                        {
                            command.CommandType = CommandType.StoredProcedure;
                            command.Parameters.Add(new SqlParameter("@setId", SqlDbType.UniqueIdentifier)).Value = set.Id;
                            command.ExecuteNonQuery();
                        }
                        Add(set, transaction);
                        transaction.Commit();
                    }
                    catch
                    {
                        transaction.Rollback();
                        throw;
                    }
                }
            }
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Exactly one of setId or phrase is meant to identify the set; an absent one goes to the
        /// procedure as DBNull. The reader yields three result sets in order: the set row, its
        /// phrases, then its results. If the first result set has no row, the phrases and results
        /// are never read and the empty instance is returned.
        /// </summary>
        private SuggestedResultSet Get(Guid? setId, string phrase, SqlConnection connection, bool loadPublishedOnly = true)
        {
            SuggestedResultSet synonymSet = new SuggestedResultSet();
            using (SqlCommand command = new SqlCommand(ProcGetSuggestedResultSet, connection))
            {
                object setIdValue = DBNull.Value;

                if (setId.HasValue)
                {
                    setIdValue = setId.Value;
                }

                object phraseValue = DBNull.Value;
                // A null, empty or whitespace phrase is sent as DBNull rather than as an empty
                // string.
                if (string.IsNullOrWhiteSpace(phrase) == false)
                {
                    phraseValue = phrase.ToLowerInvariant();
                }

                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add(new SqlParameter("@setId", SqlDbType.UniqueIdentifier)).Value = setIdValue;
                command.Parameters.Add(new SqlParameter("@phrase", SqlDbType.NVarChar)).Value = phraseValue;
                command.Parameters.Add(new SqlParameter("@loadPublishedOnly", SqlDbType.Bit)).Value = loadPublishedOnly;

                using (IDataReader reader = command.ExecuteReader())
                {
                    // The ordinals are resolved before Read, because GetOrdinal needs only the
                    // result-set schema and not a current row.
                    SuggestedResultSetOrdinals iordinals = GetSuggestedResultSetColumns(reader);
                    if (reader.Read())
                    {
                        synonymSet.Id = reader.GetGuid(iordinals.Id);
                        synonymSet.Name = reader.GetString(iordinals.Name);
                        synonymSet.LastModified = reader.GetDateTime(iordinals.DateModified);

                        // Moves on to the phrase result set; the ordinals for it must be resolved
                        // after this call, because they belong to the new result set.
                        reader.NextResult();
                        SuggestedResultPhraseOrdinals suggestedresultphraseordinals = GetSuggestedResultPhraseColumns(reader);
                        while (reader.Read())
                        {
                            synonymSet.Phrases.Add(reader.GetString(suggestedresultphraseordinals.Phrase));
                        }

                        // Moves on to the result rows. GetString and GetInt64 throw if a column
                        // holds NULL, so every row needs a Title, Target, Summary and ContentId.
                        reader.NextResult();
                        SuggestedResultOrdinals rordinals = GetSuggestedResultColumns(reader);
                        while (reader.Read())
                        {
                            SuggestedResult result = new SuggestedResult();
                            result.Id = reader.GetGuid(rordinals.Id);
                            result.Title = reader.GetString(rordinals.Title);
                            // The Target column fills Url and the Summary column fills
                            // Description.
                            result.Url = reader.GetString(rordinals.Target);
                            result.Description = reader.GetString(rordinals.Summary);
                            result.ContentId = reader.GetInt64(rordinals.ContentId);
                            synonymSet.SuggestedResults.Add(result);
                        }
                    }
                }
            }
            return synonymSet;
        }

        /// <summary>
        /// Inserts the set row first, because the phrases and results are keyed by the set id that
        /// the first procedure returns through ExecuteScalar. Every command is bound to the
        /// transaction's connection and to the transaction itself, which SqlCommand requires once a
        /// transaction is open.
        /// </summary>
        private void Add(SuggestedResultSet set, SqlTransaction transaction)
        {
            using (SqlCommand command = new SqlCommand(ProcAddSuggestedResultSet, transaction.Connection, transaction))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add(new SqlParameter("@name", SqlDbType.NVarChar)).Value = set.Name;
                set.Id = (Guid)(command.ExecuteScalar());
            }
            
            foreach (string phrase in set.Phrases)
            {
                // Blank or whitespace phrases are skipped, and the ones kept are stored lowercased
                // so that Get's lowercased lookup can find them.
                if (string.IsNullOrWhiteSpace(phrase))
                {
                    continue;
                }

                using (SqlCommand command = new SqlCommand(ProcAddSuggestedResultSetPhrase, transaction.Connection, transaction))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@setId", SqlDbType.UniqueIdentifier)).Value = set.Id;
                    command.Parameters.Add(new SqlParameter("@phrase", SqlDbType.NVarChar)).Value = phrase.ToLowerInvariant();
                    command.ExecuteNonQuery();
                }
            }

            // position counts only the results actually inserted, so a list [r1, null, r2] stores
            // r1 at 0 and r2 at 1 with no gap.
            int position = 0;
            foreach (SuggestedResult result in set.SuggestedResults)
            {
                if (result == null)
                {
                    continue;
                }

                using (SqlCommand command = new SqlCommand(ProcAddSuggestedResult, transaction.Connection, transaction))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@setId", SqlDbType.UniqueIdentifier)).Value = set.Id;
                    command.Parameters.Add(new SqlParameter("@title", SqlDbType.NVarChar)).Value = result.Title;
                    command.Parameters.Add(new SqlParameter("@target", SqlDbType.NVarChar)).Value = result.Url;
                    // A size of -1 maps to nvarchar(max), so the summary has no length limit on
                    // the client side.
                    command.Parameters.Add(new SqlParameter("@summary", SqlDbType.NVarChar, -1)).Value = result.Description;
                    command.Parameters.Add(new SqlParameter("@contentId", SqlDbType.BigInt)).Value = result.ContentId;
                    command.Parameters.Add(new SqlParameter("@position", SqlDbType.Int)).Value = position;

                    // The procedure returns the new result's id, which is written back onto the
                    // caller's object.
                    result.Id = (Guid)(command.ExecuteScalar());

                    position++;
                }
            }
        }

        /// <summary>
        /// Resolves the positions of the Id, Name and DateModified columns in the first result set
        /// by name.
        /// </summary>
        private class SuggestedResultSetOrdinals
        {
            private const string IdColumn = "Id";
            private const string NameColumn = "Name";
            private const string DateModifiedColumn = "DateModified";

            public SuggestedResultSetOrdinals(IDataReader reader)
            {
                Id = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultSetOrdinals.IdColumn);
                Name = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultSetOrdinals.NameColumn);
                DateModified = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultSetOrdinals.DateModifiedColumn);
            }

            public int Id { get; private set; }
            public int Name { get; private set; }
            public int DateModified { get; private set; }
        }

        /// <summary>
        /// Resolves the position of the Phrase column in the second result set.
        /// </summary>
        private class SuggestedResultPhraseOrdinals
        {
            private const string PhraseColumn = "Phrase";

            public SuggestedResultPhraseOrdinals(IDataReader reader)
            {
                Phrase = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultPhraseOrdinals.PhraseColumn);
            }

            public int Phrase { get; private set; }
        }

        /// <summary>
        /// Resolves the positions of the columns in the third result set, where each row is one
        /// suggested result.
        /// </summary>
        private class SuggestedResultOrdinals
        {
            private const string IdColumn = "Id";
            private const string TitleColumn = "Title";
            private const string TargetColumn = "Target";
            private const string SummaryColumn = "Summary";
            private const string ContentIdColumn = "ContentId";

            public SuggestedResultOrdinals(IDataReader reader)
            {
                Id = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultOrdinals.IdColumn);
                Title = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultOrdinals.TitleColumn);
                Target = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultOrdinals.TargetColumn);
                Summary = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultOrdinals.SummaryColumn);
                ContentId = reader.GetOrdinal(CmsSuggestedResults.SuggestedResultOrdinals.ContentIdColumn);
            }

            public int Id { get; private set; }
            public int Title { get; private set; }
            public int Target { get; private set; }
            public int Summary { get; private set; }
            public int ContentId { get; private set; }
        }

        /// <summary>
        /// Returns the cached ordinals, building them from this reader only on the first call;
        /// later readers do not change them.
        /// </summary>
        private static SuggestedResultSetOrdinals GetSuggestedResultSetColumns(IDataReader reader)
        {
            if (_suggestedResultSetOrdinals == null)
            {
                _suggestedResultSetOrdinals = new SuggestedResultSetOrdinals(reader);
            }
            return _suggestedResultSetOrdinals;
        }

        private static SuggestedResultPhraseOrdinals GetSuggestedResultPhraseColumns(IDataReader reader)
        {
            if (_suggestedResultPhraseOrdinals == null)
            {
                _suggestedResultPhraseOrdinals = new SuggestedResultPhraseOrdinals(reader);
            }
            return _suggestedResultPhraseOrdinals;
        }

        private static SuggestedResultOrdinals GetSuggestedResultColumns(IDataReader reader)
        {
            if (_suggestedResultOrdinals == null)
            {
                _suggestedResultOrdinals = new SuggestedResultOrdinals(reader);    
            }
            return _suggestedResultOrdinals;
        }
        #endregion
    }
}

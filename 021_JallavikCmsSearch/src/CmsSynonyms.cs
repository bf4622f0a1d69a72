/*
 * Keeps synonym sets in the search_synonym table using inline SQL, one row per term, tagged with
 * its set id and language id. Reads rebuild sets by grouping rows that share a set id. Add and
 * Update both start by checking for duplicate terms, inside the set and across other sets of the
 * same language, before they write anything. Update compares the stored set with the new one and
 * applies only the differences: removed terms are deleted and new terms are inserted, all in one
 * transaction. Write failures are rolled back and rethrown as SynonymSetNotSavedException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Search
{
    public class CmsSynonyms : ISynonyms
    {
        /// <summary>
        /// A languageId below 1 matches every row, so GetList(0) returns sets for all languages.
        /// Ordering by SetId keeps all rows of one set adjacent, which GetList's grouping depends
        /// on.
        /// </summary>
        private const string ProcGetSynonymSets = "select SetId, TermId, Term, LanguageId from search_synonym where LanguageId = @languageId OR @languageId < 1 order by SetId, Term";
        private const string ProcGetSynonymSet = "select SetId, TermId, Term, LanguageId from search_synonym where SetId = @SetId order by SetId, Term";
        private const string ProcAddSynonym = "INSERT INTO search_synonym (SetId, TermId, Term, LanguageId) VALUES (@SetId, @TermId, @Term, @LanguageId);";
        private const string ProcDeleteSynonymSet = "DELETE FROM search_synonym WHERE SetId = @SetId";
        private const string ProcDeleteSynonym = "DELETE FROM search_synonym WHERE TermId = @TermId";

        /// <summary>
        /// Built from the request's connection string; the properties below read parts of it.
        /// </summary>
        private SqlConnectionStringBuilder _connectionStringBuilder;
        SearchServerSettingsData _searchSettings;

        public CmsSynonyms()
        {
            Initialize();
        }

        private string ConnectionString
        {
            get
            {
                return _connectionStringBuilder.ConnectionString;
            }
        }

        private string SiteDatabaseServer
        {
            get
            {
                return _connectionStringBuilder.DataSource;
            }
        }

        private string SiteDatabase
        {
            get
            {
                return _connectionStringBuilder.InitialCatalog;
            }
        }

        /// <summary>
        /// Loads the connection string and the search server settings. The constructor calls it, so
        /// the connection string must be available when an instance is created.
        /// </summary>
        public void Initialize()
        {
            EkRequestInformation ekRequestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            _connectionStringBuilder = new SqlConnectionStringBuilder(ekRequestInfo.ConnectionString);
            SearchServerSettingsManager searchServerSettingsManager = new SearchServerSettingsManager();
            _searchSettings = searchServerSettingsManager.GetItem();
        }

        /// <summary>
        /// Groups the ordered rows into sets: a new SynonymSet starts whenever SetId differs from
        /// the previous row's. For example, rows (A, auto), (A, car), (B, tv) give two sets, A with
        /// two terms and B with one. The language id of a set comes from its first row.
        /// </summary>
        public List<SynonymSet> GetList(int languageId)
        {
            List<SynonymSet> synonymSetList = new List<SynonymSet>();
            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand(ProcGetSynonymSets, connection))
                {
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add(new SqlParameter("@LanguageId", SqlDbType.Int)).Value = languageId;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        SynonymOrdinals iordinals = new SynonymOrdinals(reader);
                        SynonymSet synonymSet = null;
                        while (reader.Read())
                        {
                            Guid currentSetId = reader.GetGuid(iordinals.SetId);
                            if (synonymSet == null || synonymSet.Id != currentSetId)
                            {
                                synonymSet = new SynonymSet
                                {
                                    Id = currentSetId,
                                    LanguageId = reader.GetInt32(iordinals.LanguageId)
                                };
                                synonymSetList.Add(synonymSet);
                            }

                            synonymSet.Terms.Add(new SynonymSetTerm
                            {
                                Id = reader.GetGuid(iordinals.TermId),
                                Term = reader.GetString(iordinals.Term)
                            });
                        }
                    }
                }
            }
            return synonymSetList;
        }

        /// <summary>
        /// Returns null when no row has this set id. Otherwise the set is built from its rows,
        /// taking the language id from the first row.
        /// </summary>
        public SynonymSet GetItem(Guid id)
        {
            SynonymSet synonymSet = null;

            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                connection.Open();

                using (SqlCommand command = new SqlCommand(ProcGetSynonymSet, connection))
                {
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add(new SqlParameter("@SetId", SqlDbType.UniqueIdentifier)).Value = id;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        SynonymOrdinals iordinals = new SynonymOrdinals(reader);
                        while (reader.Read())
                        {
                            if (synonymSet == null)
                            {
                                synonymSet = new SynonymSet
                                {
                                    Id = reader.GetGuid(iordinals.SetId),
                                    LanguageId = reader.GetInt32(iordinals.LanguageId)
                                };
                            }

                            synonymSet.Terms.Add(new SynonymSetTerm
                            {
                                Id = reader.GetGuid(iordinals.TermId),
                                Term = reader.GetString(iordinals.Term)
                            });
                        }
                    }
                }
            }
            return synonymSet;
        }

        /// <summary>
        /// Throws DuplicateSynonymException before anything is written. A set id with no stored
        /// rows is treated as new and passed to Add, which gives it a new id. Otherwise only the
        /// difference is applied, using the term type's equality to compare old and new terms.
        /// </summary>
        public void Update(SynonymSet data)
        {
            VerifyNoDuplicates(data);
            SynonymSet previousData = GetItem(data.Id);
            if (previousData == null)
            {
                Add(data);
                return;
            }

            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                connection.Open();

                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        foreach (SynonymSetTerm term in previousData.Terms)
                        {
                            if (data.Terms.Contains(term) == false)
                            {
                                // Stored terms missing from the new data are deleted by their
                                // stored id.
                                DeleteTerm(term.Id, transaction);
                            }
                        }
                        foreach (SynonymSetTerm term in data.Terms)
                        {
                            if (previousData.Terms.Contains(term) == false)
                            {
                                // New terms get a fresh id, written back onto the caller's term
                                // object, and are inserted under data.LanguageId.
                                term.Id = Guid.NewGuid();
                                AddTerm(data.Id, data.LanguageId, term.Id, term.Term, transaction);
                            }
                        }

                        transaction.Commit();
                    }
                    catch (Exception ex)
                    {
                        transaction.Rollback();
                        throw new SynonymSetNotSavedException(ex);
                    }
                }
            }
        }

        /// <summary>
        /// Each set is saved in its own transaction, so a failure on one set leaves the sets before
        /// it saved.
        /// </summary>
        public void Update(List<SynonymSet> data)
        {
            foreach (SynonymSet set in data)
            {
                Update(set);
            }
        }

        /// <summary>
        /// Always assigns a new set id and new term ids, overwriting any the caller supplied. A
        /// term whose text is null makes AddTerm throw, which rolls the whole set back.
        /// </summary>
        public SynonymSet Add(SynonymSet data)
        {
            VerifyNoDuplicates(data);
            data.Id = Guid.NewGuid();

            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                connection.Open();

                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        foreach (SynonymSetTerm term in data.Terms)
                        {
                            term.Id = Guid.NewGuid();
                            AddTerm(data.Id, data.LanguageId, term.Id, term.Term, transaction);
                        }

                        transaction.Commit();
                    }
                    catch (Exception ex)
                    {
                        transaction.Rollback();
                        throw new SynonymSetNotSavedException(ex);
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// Each set is added in its own transaction; the same list is returned with its ids filled
        /// in.
        /// </summary>
        public List<SynonymSet> Add(List<SynonymSet> data)
        {
            foreach (SynonymSet set in data)
            {
                Add(set);
            }
            return data;
        }

        /// <summary>
        /// Removes every term row of the set with one DELETE.
        /// </summary>
        public void Delete(Guid id, int languageId)
        {
            using (SqlConnection connection = new SqlConnection(ConnectionString))
            {
                connection.Open();

                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        using (SqlCommand command = new SqlCommand(ProcDeleteSynonymSet, connection, transaction))
                        {
                            command.CommandType = CommandType.Text;
                            command.Parameters.Add(new SqlParameter("@SetId", SqlDbType.UniqueIdentifier)).Value = id;
                            command.ExecuteNonQuery();
                        }

                        transaction.Commit();
                    }
                    catch (Exception ex)
                    {
                        transaction.Rollback();
                        throw new SynonymSetNotSavedException(ex);
                    }
                }
            }
        }

        /// <summary>
        /// Duplicates are checked in two ways. A term that occurs more than once within data fails
        /// the check. So does a term equal to any term of another set in the same language; the set
        /// with data's own id is skipped, so an update does not clash with its stored self.
        /// GetList(data.LanguageId) with a language id below 1 compares against sets of every
        /// language.
        /// </summary>
        private void VerifyNoDuplicates(SynonymSet data)
        {
            bool duplicateFound = false;
            foreach (SynonymSetTerm term in data.Terms)
            {
                if (data.Terms.Count(t => term.Equals(t)) > 1)
                {
                    duplicateFound = true;
                }
            }

            foreach (SynonymSet set in GetList(data.LanguageId))
            {
                if (set.Id != data.Id)
                {
                    foreach (SynonymSetTerm term in set.Terms)
                    {
                        if (data.Terms.Find(t => term.Equals(t)) != null)
                        {
                            duplicateFound = true;
                        }
                    }
                }
            }

            if (duplicateFound)
            {
                throw new DuplicateSynonymException();
            }
        }

        /// <summary>
        /// Terms are stored trimmed and lowercased, so "  Car " is saved as "car".
        /// </summary>
        private void AddTerm(Guid setId, int languageId, Guid termId, string term, SqlTransaction transaction)
        {
            using (SqlCommand command = new SqlCommand(ProcAddSynonym, transaction.Connection, transaction))
            {
                command.CommandType = CommandType.Text;
                command.Parameters.Add(new SqlParameter("@SetId", SqlDbType.UniqueIdentifier)).Value = setId;
                command.Parameters.Add(new SqlParameter("@LanguageId", SqlDbType.Int)).Value = languageId;
                command.Parameters.Add(new SqlParameter("@TermId", SqlDbType.UniqueIdentifier)).Value = termId;
                command.Parameters.Add(new SqlParameter("@Term", SqlDbType.NVarChar)).Value = term.Trim().ToLowerInvariant();

                command.ExecuteNonQuery();
            }
        }

        private void DeleteTerm(Guid termId, SqlTransaction transaction)
        {
            using (SqlCommand command = new SqlCommand(ProcDeleteSynonym, transaction.Connection, transaction))
            {
                command.CommandType = CommandType.Text;
                command.Parameters.Add(new SqlParameter("@TermId", SqlDbType.UniqueIdentifier)).Value = termId;

                command.ExecuteNonQuery();
            }
        }

        public void Sync()
        {
            throw new NotImplementedException();
        }

        #region Helpers

        /// <summary>
        /// Resolves the position of each search_synonym column by name for the current reader; a
        /// new instance is built for each query.
        /// </summary>
        private class SynonymOrdinals
        {
            private const string SetIdColumn = "SetId";
            private const string TermIdColumn = "TermId";
            private const string TermColumn = "Term";
            private const string LanguageIdColumn = "LanguageId";

            public SynonymOrdinals(IDataReader reader)
            {
                SetId = reader.GetOrdinal(SynonymOrdinals.SetIdColumn);
                TermId = reader.GetOrdinal(SynonymOrdinals.TermIdColumn);
                Term = reader.GetOrdinal(SynonymOrdinals.TermColumn);
                LanguageId = reader.GetOrdinal(SynonymOrdinals.LanguageIdColumn);
            }

            public int SetId { get; private set; }
            public int TermId { get; private set; }
            public int Term { get; private set; }
            public int LanguageId { get; private set; }
        }
        #endregion
    }
}

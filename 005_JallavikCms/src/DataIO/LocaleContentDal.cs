/*
 * Stores and reads the ordered list of fallback locales for a content item in the content_fallback
 * table. GetContentFallbackLocales reads the IDs in preference order. SetContentFallbackLocales
 * replaces the whole list by deleting the item's rows and inserting the new IDs with preferences
 * 1, 2, 3 and so on, while DisableContentFallbackLocales runs just the delete.
 * IsContentUsingFallbackLocales builds on the reader, so it shares the reader's handling of
 * errors.
 */
namespace Jallavik.Cms.DataIO
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;

    internal class LocaleContentDal : BaseBusinessDal
    {
        public LocaleContentDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Passes null to the base in place of request information.
        /// </summary>
        private LocaleContentDal() : base(null)
        {
        }


        /// <summary>
        /// Returns language IDs for the content item ordered by their stored preference, using 0 as
        /// ReadIntegerValue's default for a row whose language_id cannot be read as an integer. Any
        /// exception is caught without logging, so a failed query returns whatever IDs were read
        /// before it, which is usually an empty list.
        /// </summary>
        public List<int> GetContentFallbackLocales(long contentId)
        {
            var locales = new List<int>();
            try
            {
                using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using(var command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.Text;
                        command.CommandText = "select language_id from content_fallback where content_id = @contentId order by preference";
                        command.Parameters.Clear();
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("contentId", contentId, DbType.Int64, 8));
                        
                        connection.Open();

                        using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                int locale =  EkFunctions.ReadIntegerValue(reader["language_id"], 0);
                                locales.Add(locale);
                            }
                        }
                    }
                    
                }

            }
            catch (Exception) { }
            return locales;
        }

        /// <summary>
        /// Replaces the fallback list. The delete runs first, then each locale is inserted with a
        /// preference equal to its list position plus one, so [5, 3] stores 5 at preference 1 and 3
        /// at preference 2. An empty list leaves the item with no fallback rows, the same result as
        /// DisableContentFallbackLocales.
        /// </summary>
        public void SetContentFallbackLocales(long contentId, List<int> locales)
        {
            try
            {
                using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using(var command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.Text;
                        command.CommandText = "DELETE FROM content_fallback where content_id = @contentId";
                        command.Parameters.Clear();
                        command.Parameters.AddWithValue("@contentId", contentId);
                        
                        connection.Open();
                        command.ExecuteNonQuery();
                    }                    
                }

                // Each insert opens its own connection and there is no shared transaction, so an
                // exception partway through leaves the old rows deleted and only the earlier
                // locales inserted. The exception is logged and rethrown.
                for (int i = 0; i < locales.Count; i++)
                {
                    using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
                    {
                        using (var command = connection.CreateCommand())
                        {
                            command.CommandText = "l10n_AddContentFallback";
                            command.CommandType = CommandType.StoredProcedure;
                            command.Parameters.Clear();
                            command.Parameters.AddWithValue("@contentId", contentId);
                            command.Parameters.AddWithValue("@languageId", locales[i]);
                            command.Parameters.AddWithValue("@preference", i + 1);
                        
                            connection.Open();
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// True when at least one fallback row exists; because the reader swallows errors, a failed
        /// query also yields false.
        /// </summary>
        public bool IsContentUsingFallbackLocales(long contentId)
        {
            return this.GetContentFallbackLocales(contentId).Count > 0;
        }

        /// <summary>
        /// Runs the same delete that SetContentFallbackLocales starts with and inserts nothing;
        /// errors are logged and rethrown.
        /// </summary>
        public void DisableContentFallbackLocales(long contentId)
        {
            try
            {
                using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using(var command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.Text;
                        command.CommandText = "DELETE FROM content_fallback where content_id = @contentId";
                        command.Parameters.Clear();
                        command.Parameters.AddWithValue("@contentId", contentId);
                        
                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }

            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }
}

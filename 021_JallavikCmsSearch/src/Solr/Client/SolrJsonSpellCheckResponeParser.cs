namespace Jallavik.Cms.Search.Solr.Client
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Runtime.Serialization.Json;
    using System.Text;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Parser for JSON spell check responses.
    /// </summary>
    public class SolrJsonSpellCheckResponeParser
    {
        #region Constants

        /// <summary>
        /// Response string for "Correctly spelled".
        /// </summary>
        private const string SolrNetResponseString_CorrectlySpelled = "correctlySpelled";

        /// <summary>
        /// Response string for the spell correction.
        /// </summary>
        private const string SolrNetResponseString_Collation = "collation";

        #endregion

        #region Public Methods

        /// <summary>
        /// Parses the SOLR JSON spell check response.
        /// </summary>
        /// <param name="jsonString">The spell check JSON response.</param>
        /// <returns>The query completion response for the specified spell check response data.</returns>
        public static QueryCompletionResponse ParseSolrJsonSpellCheckReponse(string jsonString)
        {
            QueryCompletionResponse cor = new QueryCompletionResponse();

            try
            {
                SolrJsonQueryCompletionResponse jsonResponse = Deserialise<SolrJsonQueryCompletionResponse>(jsonString);

                if (jsonResponse.QueryCompletionResult.QueryCompletions.Count > 0)
                {
                    List<QueryCompletionTerm> queryCompletions = new List<QueryCompletionTerm>();

                    foreach (SolrJsonQueryCompletion completion in jsonResponse.QueryCompletionResult.QueryCompletions)
                    {
                        QueryCompletionTerm qct = new QueryCompletionTerm();

                        qct.Completion = completion.Suggestion;

                        queryCompletions.Add(qct);
                    }

                    cor.QueryCompletions = queryCompletions;
                }
            }
            catch (Exception ex)
            {
                Log.WriteWarning("Exception in SolrJsonSpellCheckResponeParser.ParseSolrJsonSpellCheckReponse = " + ex.Message);
            }

            return cor;
        }

        /// <summary>
        /// Deserializes a JSON string into a strong-typed object.
        /// </summary>
        /// <typeparam name="T">The type to deserialize into.</typeparam>
        /// <param name="json">The input JSON string.</param>
        /// <returns>A strongly-typed object of the specified type.</returns>
        public static T Deserialise<T>(string json)
        {
            T obj = Activator.CreateInstance<T>();

            using (MemoryStream ms = new MemoryStream(Encoding.UTF8.GetBytes(json)))
            {
                obj = (T)new DataContractJsonSerializer(obj.GetType()).ReadObject(ms);

                return obj;
            }
        }

        #endregion
    }
}

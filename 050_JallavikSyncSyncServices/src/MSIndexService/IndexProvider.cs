/*
 * Looks up file paths in an MSIDXS index catalog by running one query through OLE DB and returning
 * the Path column of each row it finds. The SearchParam given at construction decides the query:
 * its SearchType picks between a query for one content item and language and a query for a folder,
 * and its Catalog is the data source. Both queries compare dates against the current UTC time as a
 * quoted yyyy-MM-dd HH:mm:ss literal, so results depend on when GetFilePaths runs.
 */
namespace Jallavik.Sync.SyncServices.MSIndexService
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.OleDb;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
    
    /// <summary>
    /// Provides an interface to the msindex service through the MSIDXS provider.
    /// </summary>
    public class IndexProvider
    {
        /// <summary>SearchParam object</summary>
        private SearchParam _searchParam;

        /// <summary>
        /// Initializes a new instance of the IndexProvider class.
        /// </summary>
        /// <param name="param">SearchParam object</param>
        public IndexProvider(SearchParam param)
        {
            // The SearchParam reference is kept, so changes made to that object later affect the
            // next GetFilePaths call.
            _searchParam = param;
        }

        /// <summary>
        /// Queries the service for all file paths that are ready for public and conform to the queryString.
        /// </summary>
        /// <returns>list of file paths matching search attributes</returns>
        public List<string> GetFilePaths()
        {
            const int ResultNum = 0;
            DataTable[] results = null;
            
            // Connection information
            OleDbDataAdapter da = new OleDbDataAdapter();

            OleDbCommand selectCommand = new OleDbCommand();
            OleDbConnection myConnection = new OleDbConnection();

            // Initialize OLE DB objects
            da.SelectCommand = selectCommand;
            selectCommand.Connection = myConnection;

            try
            {
                results = new DataTable[1];
                results[0] = new DataTable("Results");
            
                switch (this._searchParam.SearchType)
                {
                    // Both content directions share one query on contentid64 and contentlanguage.
                    // It needs a golivedate no later than now, and an expirydate before now or an
                    // expirytype above 1; a null date passes its check.
                    case SearchPublicPrivateType.PublicToPrivateContent:
                    case SearchPublicPrivateType.PrivateToPublicContent:
                        //// Query from Content public content
                        da.SelectCommand.CommandText = 
                           string.Format("SELECT Path FROM SCOPE() WHERE (contentid64 > 0 "
                            + " AND contentlanguage > 0 "
                            + " AND (golivedate IS NULL OR golivedate <= {0}) "
                            + "AND (expirydate IS NULL OR expirydate < {0} OR expirytype > 1) "
                            + "AND contentid64 = {1} "
                            + " AND contentlanguage = {2})", "'" + DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss") + "'", this._searchParam.ContentId, this._searchParam.ContentLanguage);                                                            
                        break;
                    // Both folder directions share one query. FolderId fills both folderid and
                    // InPerm, and the date literal fills the golivedate and expirydate checks.
                    case SearchPublicPrivateType.PublicToPrivateFolder:
                    case SearchPublicPrivateType.PrivateToPublicFolder:
                        //// Query from a folder
                        da.SelectCommand.CommandText =
                            string.Format("SELECT Path FROM SCOPE() WHERE (contentid64 > 0 "
                            + " AND contentlanguage > 0 AND folderid = {0}) AND (golivedate IS NULL OR golivedate >= {1})"
                            + " AND (expirydate IS NULL OR expirydate < {1} OR expirytype > 1) AND InPerm = {0})", this._searchParam.FolderId, "'" + DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss") + "'");                                                         
                        break;                       
                }
                
                // The connection string is set just before Fill, which opens the closed connection
                // itself for the query.
                myConnection.ConnectionString = "Provider=MSIDXS.1;Integrated Security ." + "=\"\"" + @";Data Source=" + this._searchParam.Catalog;
                da.Fill(results[0]);
            }
            catch (Exception exceptionObj)
            {
                // The Log Policy decides whether to rethrow. When it does not, the method carries
                // on and returns the paths of whatever rows the table received, possibly none.
                if (ExceptionPolicy.HandleException(exceptionObj, "Log Policy"))
                {
                    throw;
                }
            }
            finally
            {
                myConnection.Close();
            }

            // Capacity is preset to the row count, and each Path value is cast directly to string.
            List<string> pathResults = new List<string>(results[ResultNum].Rows.Count);
            for (int counter = 0; counter < results[ResultNum].Rows.Count; counter++)
            {
                pathResults.Add((string)results[ResultNum].Rows[counter]["Path"]);
            }

            return pathResults; 
        }
    }
}

/*
 * Looks up the alias name of one content item by querying the cms_GetUrlAlias table function. It
 * uses a new connection built from the request's connection string and returns the single scalar
 * result as a string.
 */
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.UrlAliasing
{
internal class UrlAliasCommonDal
{
	#region "Variables"
	private EkRequestInformation _RequestInfo;
	#endregion
    #region "Constructors"
    public UrlAliasCommonDal(EkRequestInformation requestInformation)
    {
		_RequestInfo = requestInformation;
    }
    #endregion

    public string GetAliasForContent(long contentId)
    {        
        // The language passed to the query comes from the current request through
        // Utilities.GetContentLanguage, not from the caller.
        int contentLanguage = Utilities.GetContentLanguage(_RequestInfo);
        string returnValue = string.Empty;
        using (SqlConnection conn = new SqlConnection(_RequestInfo.ConnectionString))
        {
            string query = "Select AliasName from cms_GetUrlAlias(@ContentId, @ContentLanguage)";
            conn.Open();
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = query;
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@ContentId", System.Data.SqlDbType.BigInt).Value = contentId;
                cmd.Parameters.Add("@ContentLanguage", System.Data.SqlDbType.Int, 4).Value = contentLanguage;
                returnValue = EkFunctions.ReadDbString(cmd.ExecuteScalar());
            }
        }
        return returnValue;
    }
}
}

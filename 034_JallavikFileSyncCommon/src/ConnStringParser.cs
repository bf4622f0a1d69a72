/*
 * Parses SQL Server connection strings with SqlConnectionStringBuilder, given either as text or as
 * the value of a named XML child element, to read single keywords or build a summary for logs.
 */
using System.Data.SqlClient;
using System.Xml.Linq;

namespace Jallavik.FileSync.Common
{
  public static class ConnStringParser
  {
    public static string GetSecureString(string connectionString)
    {
      if (string.IsNullOrEmpty(connectionString))
      {
        // Null and empty input both yield this fixed marker instead of being parsed.
        return "EMPTY";
      }
      else
      {
        SqlConnectionStringBuilder SqlBuilder = new SqlConnectionStringBuilder(connectionString);
        // Only these three keywords are copied, so other parts of the connection string, such as
        // credentials, are left out.
        string secureConnString = string.Format("[DataSource={0}, InitialCatalog={1}, AttachDBFilename={2}]", ReadSafe.GetString(SqlBuilder.DataSource), ReadSafe.GetString(SqlBuilder.InitialCatalog), ReadSafe.GetString(SqlBuilder.AttachDBFilename));
        return secureConnString;
      }
    }

    #region XDocument connString

    public static string GetValue(XElement element, string xmlTagName, string connStringKey)
    {
      // The whole string is lowercased before parsing, so Data Source=SrvA comes back as srva.
      var connString = element.Element(xmlTagName).Value.ToLower();
      return new SqlConnectionStringBuilder(connString)[connStringKey] as string;
    }

    public static string GetValue(XElement element, string xmlTagName, string connStringKey, string altConnStringKey)
    {
      var connString = element.Element(xmlTagName).Value.ToLower();
      // The alternate keyword is read only when the first lookup returns null.
      return (new SqlConnectionStringBuilder(connString)[connStringKey] ?? new SqlConnectionStringBuilder(connString)[altConnStringKey]) as string;
    }

    #endregion

    #region string connString - SQL Connection String

    public static string GetValue(string connString, string connStringKey)
    {
      if (string.IsNullOrEmpty(connString))
      {
        // Null or empty text returns an empty string instead of being parsed.
        return string.Empty;
      }

      var lwrConnString = connString.ToLower();
      return new SqlConnectionStringBuilder(lwrConnString)[connStringKey] as string;
    }

    public static string GetValue(string connString, string connStringKey, string altConnStringKey)
    {
      if (string.IsNullOrEmpty(connString))
      {
        return string.Empty;
      }

      var lwrConnString = connString.ToLower();
      return (new SqlConnectionStringBuilder(lwrConnString)[connStringKey] ?? new SqlConnectionStringBuilder(lwrConnString)[altConnStringKey]) as string;
    }

    #endregion
  }
}

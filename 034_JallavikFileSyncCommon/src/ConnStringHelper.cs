/*
 * Decides whether two SQL Server connection strings name the same database on the same server, and
 * looks up a site's configured connection-string name. AreEqual parses both strings, requires
 * DatabaseNameMatches to accept the catalog or attached file, and then compares the data source.
 * Both lookups are delegated to the site's configuration list.
 */
using Jallavik.FileSync.Common.DataConfiguration;
using System;
using System.Data.SqlClient;

namespace Jallavik.FileSync.Common
{
  public static class ConnStringHelper
  {
    /// <summary>
    /// Tries trimmed, case-insensitive InitialCatalog first and then falls back to
    /// AttachDBFilename, so catalogs A and B still match when both sides attach C:\db.mdf.
    /// </summary>
    private static bool DatabaseNameMatches(SqlConnectionStringBuilder connection1, SqlConnectionStringBuilder connection2)
    {
      //compare the regular name
      bool isDBEqual = String.Compare(connection1.InitialCatalog.Trim(), connection2.InitialCatalog.Trim(), true) == 0;
      // Equal catalogs only count when they hold more than whitespace; two blank catalogs go on to
      // the later checks.
      if (isDBEqual &&
          !String.IsNullOrEmpty(connection1.InitialCatalog) && !String.IsNullOrEmpty(connection2.InitialCatalog) &&
          connection1.InitialCatalog.Trim().Length > 0 && connection2.InitialCatalog.Trim().Length > 0)
      {
        return true;
      }

      //normal matching didn't work, compare the SQL Express versions
      isDBEqual = String.Compare(connection1.AttachDBFilename.Trim(), connection2.AttachDBFilename.Trim(), true) == 0;
      if (isDBEqual &&
          !String.IsNullOrEmpty(connection1.AttachDBFilename) && !String.IsNullOrEmpty(connection2.AttachDBFilename) &&
          connection1.AttachDBFilename.Trim().Length > 0 && connection2.AttachDBFilename.Trim().Length > 0)
      {
        return true;
      }

      //Null Case
      if (String.IsNullOrEmpty(connection1.InitialCatalog) && String.IsNullOrEmpty(connection2.InitialCatalog) && String.IsNullOrEmpty(connection1.AttachDBFilename) && String.IsNullOrEmpty(connection2.AttachDBFilename))
      {
        // Neither side names a catalog or a file, which counts as a match.
        return true;
      }

      //Empty String case
      if (!String.IsNullOrEmpty(connection1.InitialCatalog) && !String.IsNullOrEmpty(connection2.InitialCatalog) && !String.IsNullOrEmpty(connection1.AttachDBFilename) && !String.IsNullOrEmpty(connection2.AttachDBFilename) &&
          connection1.InitialCatalog.Trim().Length == 0 && connection2.InitialCatalog.Trim().Length == 0 && connection1.AttachDBFilename.Trim().Length == 0 && connection2.AttachDBFilename.Trim().Length == 0)
      {
        // Reached only when all four values are non-empty yet whitespace-only.
        return true;
      }

      return false;
    }

    public static bool AreEqual(string connectionString1, string connectionString2)
    {
      //create the builders
      SqlConnectionStringBuilder connection1 = new SqlConnectionStringBuilder(connectionString1);
      // The builder constructor throws ArgumentException on a malformed string, so such input
      // raises an exception instead of returning false.
      SqlConnectionStringBuilder connection2 = new SqlConnectionStringBuilder(connectionString2);

      //Check Database match
      if (DatabaseNameMatches(connection1, connection2))
      {
        //Check if the Database servers match
        if (0 == String.Compare(connection1.DataSource.Trim(), connection2.DataSource.Trim(), true))
        {
          // Server names are compared only after the database matched, trimmed and
          // case-insensitively, e.g. MyServer and myserver match.
          return true;
        }
      }

      return false;
    }



    public static bool GetConnStringName(this ISiteDBCommonData siteDbCommonData, string connectionInfo, string sitePath, out string connStringName)
    {
      if ((siteDbCommonData != null) && (siteDbCommonData.SiteDbConfigList != null))
      {
        ServiceSpecificConfigData currentSiteDB = siteDbCommonData.SiteDbConfigList.GetSiteDBSettingsForConnection(siteDbCommonData.SiteDbConfigList, connectionInfo, sitePath);
        if (currentSiteDB != null)
        {
          connStringName = currentSiteDB.Database;
          return true;
        }
      }

      // On failure the out value is null and false is returned.
      connStringName = null;
      return false;
    }

    public static bool GetConnStringName(ISiteDBCommonData siteDbCommonData, string connectionInfo, out string connStringName)
    {
      if ((siteDbCommonData != null) && (siteDbCommonData.SiteDbConfigList != null))
      {
        SiteDbSettings currentSiteDB = siteDbCommonData.SiteDbConfigList.GetSiteDBSettingsForConnection(connectionInfo, siteDbCommonData.SiteDbConfigList);
        if (currentSiteDB != null)
        {
          // This overload yields the settings' Name, while the extension overload yields the
          // Database value.
          connStringName = currentSiteDB.Name;
          return true;
        }
      }

      connStringName = null;
      return false;
    }
  }
}

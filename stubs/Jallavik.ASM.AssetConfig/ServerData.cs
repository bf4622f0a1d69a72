// Stand-in for the Jallavik.ASM.AssetConfig library: the asset server's record of one server
// (a row of AssetServerTable), read and written through the Enterprise Library Data stand-in.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.ASM.AssetConfig
{
    /// <summary>One server's row of AssetServerTable in a site database.</summary>
    [Serializable]
    public class ServerData
    {
        public string Identification { get; set; }
        public string PdfCallbackUrl { get; set; }
        public string SiteAddress { get; set; }
        public bool Active { get; set; }
        public DateTime DateModified { get; set; }

        /// <summary>The row of the server at hostName in the named database, or null when it has none.</summary>
        public ServerData GetServerData(string hostName, string databaseName)
        {
            Database db = new DatabaseProviderFactory().Create(databaseName);
            DbCommand cmd = db.GetSqlStringCommand(
                "SELECT id, pdfCallbackUrl, siteAddress, active, dateModified FROM AssetServerTable WHERE siteAddress = @siteAddress");
            db.AddInParameter(cmd, "siteAddress", DbType.String, hostName);
            using (IDataReader reader = db.ExecuteReader(cmd))
            {
                if (!reader.Read())
                    return null;
                return new ServerData
                {
                    Identification = Convert.ToString(reader[0]),
                    PdfCallbackUrl = Convert.ToString(reader[1]),
                    SiteAddress = Convert.ToString(reader[2]),
                    Active = !(reader[3] is DBNull) && Convert.ToBoolean(reader[3]),
                    DateModified = reader[4] is DBNull ? DateTime.MinValue : Convert.ToDateTime(reader[4])
                };
            }
        }

        /// <summary>Writes this row into the named database: updates the row with this id, or adds it.</summary>
        public void Create(string databaseName)
        {
            Database db = new DatabaseProviderFactory().Create(databaseName);
            DbCommand cmd = db.GetSqlStringCommand(
                "UPDATE AssetServerTable SET pdfCallbackUrl = @pdfCallbackUrl, siteAddress = @siteAddress, active = @active, dateModified = @dateModified WHERE id = @id; " +
                "IF @@ROWCOUNT = 0 INSERT INTO AssetServerTable (id, pdfCallbackUrl, siteAddress, active, dateModified) VALUES (@id, @pdfCallbackUrl, @siteAddress, @active, @dateModified)");
            db.AddInParameter(cmd, "id", DbType.String, Identification);
            db.AddInParameter(cmd, "pdfCallbackUrl", DbType.String, PdfCallbackUrl);
            db.AddInParameter(cmd, "siteAddress", DbType.String, SiteAddress);
            db.AddInParameter(cmd, "active", DbType.Boolean, Active);
            db.AddInParameter(cmd, "dateModified", DbType.DateTime, DateModified);
            db.ExecuteNonQuery(cmd);
        }

        /// <summary>The ids of every server the named database knows.</summary>
        public string[] GetAllServerIDs(string databaseName)
        {
            Database db = new DatabaseProviderFactory().Create(databaseName);
            DbCommand cmd = db.GetSqlStringCommand("SELECT id FROM AssetServerTable");
            var ids = new List<string>();
            using (IDataReader reader = db.ExecuteReader(cmd))
            {
                while (reader.Read())
                    ids.Add(Convert.ToString(reader[0]));
            }
            return ids.ToArray();
        }
    }
}

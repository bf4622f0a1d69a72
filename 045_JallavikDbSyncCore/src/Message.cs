using System.Text;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// Readable text of the conflicts a database sync recorded, as the sync history screens show
    /// them (026's ServerInformation.GetFriendlyConflictsMessage).
    /// </summary>
    public static class Message
    {
        /// <summary>
        /// One line per conflict row: its table, type and stage, the error, and the local and
        /// remote key values; empty when there are no rows.
        /// </summary>
        public static string FriendlyMessage(ConflictRowList rows)
        {
            var text = new StringBuilder();
            if (rows == null)
            {
                return string.Empty;
            }

            foreach (ConflictRow row in rows)
            {
                text.AppendFormat("Table {0}: {1} conflict during {2}", row.TableName, row.Type, row.Stage);
                if (!string.IsNullOrEmpty(row.ErrorMessage))
                {
                    text.Append(": ").Append(row.ErrorMessage);
                }

                if (row.LocalChange != null && row.LocalChange.Count > 0)
                {
                    text.Append("; local ").Append(string.Concat(row.LocalChange));
                }

                if (row.RemoteChange != null && row.RemoteChange.Count > 0)
                {
                    text.Append("; remote ").Append(string.Concat(row.RemoteChange));
                }

                text.AppendLine();
            }

            return text.ToString();
        }
    }
}

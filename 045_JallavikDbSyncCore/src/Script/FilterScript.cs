/*
 * Builds the SELECT texts that read one scope table's changes. The change query joins the table to
 * its _tracking table on every key column, and the tombstone query reads deleted rows from the
 * tracking table alone. Both list key columns, then non-key columns, then the same sync metadata
 * block, so the two results share one shape and can be combined with Union and sorted with
 * OrderBy. All texts are built once in the constructor and only read afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.DbSync.Core.Script.Template;
using Microsoft.Synchronization.Data;
namespace Jallavik.DbSync.Core.Script
{
    [Serializable]
    internal class FilterScript
    {
        private List<string> _primaryColumns;
        private List<string> _nonPrimaryColumns;
        private string _selectStatement;
        private string _tombsoneSelectStatement;
        private string _orderBy;
        private string _union;

        #region .ctor
        /// <summary>
        /// Key and non-key lists keep the order of ti.Columns, which fixes the column order of both
        /// queries.
        /// </summary>
        public FilterScript(ScopeTable ti)
        {
            _primaryColumns = ti.Columns.Where(p => p.Primary).Select(p => p.Name).ToList();
            _union = " union ";
            try
            {
                var textTypes = ti.Columns.Where(p => p.Type == EkSqlDbType.Text || p.Type == EkSqlDbType.NText).Select(p => p.Type).ToList();
                // SQL Server cannot compare text or ntext values, so the duplicate removal of a
                // plain union fails on them; union all is used when either type is present. If
                // reading the columns throws, the plain union set just above stays.
                _union = textTypes.Count > 0 ? " union all " : " union ";
            }
            catch
            {
            }
            _nonPrimaryColumns = ti.Columns.Where(p => !p.Primary).Select(p => p.Name).ToList();
            StringBuilder sbChange = new StringBuilder();
            StringBuilder sbTombstone = new StringBuilder();
            _orderBy = string.Empty;
            string on = string.Empty;
            sbChange.Append("select ");
            sbTombstone.Append("select ");
            foreach (string s in PrimaryColumns)
            {
                sbChange.Append("t.[" + s + "],");
                sbTombstone.Append("t.[" + s + "],");
                _orderBy += "t.[" + s + "],";
                // The join condition ANDs one equality per key; for keys a and b it reads
                // c.[a]=t.[a] and c.[b]=t.[b].
                if (string.IsNullOrEmpty(on))
                    on = "c.[" + s + "]=t.[" + s + "]";
                else
                    on += " and c.[" + s + "]=t.[" + s + "]";
            }
            _orderBy = _orderBy.TrimEnd(new char[] { ',' });
            foreach (string s in NonPrimaryColumns)
            {
                sbChange.Append("c.[" + s + "],");
                //actual row is not required for tombstone
                sbTombstone.Append("Null,");
            }
            // Update peer values come from the local columns when no scope or a different scope
            // made the last update (update_scope_local_id null or not @sync_scope_local_id). That
            // uses restore_timestamp when set and otherwise sync_row_timestamp. For the requesting
            // scope's own updates, the stored sync_update_peer values are returned. Create peer
            // values follow the same rule with create_scope_local_id.
            string o = @" t.sync_row_is_tombstone, t.sync_row_timestamp,case when (t.update_scope_local_id is null or t.update_scope_local_id <> @sync_scope_local_id) 
                               then case when (t.restore_timestamp is null) then convert(bigint, t.sync_row_timestamp) else t.restore_timestamp end else t.sync_update_peer_timestamp end as sync_update_peer_timestamp,
                            case when (t.update_scope_local_id is null or t.update_scope_local_id <> @sync_scope_local_id) 
                               then t.local_update_peer_key else t.sync_update_peer_key end as sync_update_peer_key,
                            case when (t.create_scope_local_id is null or t.create_scope_local_id <> @sync_scope_local_id) 
                               then t.local_create_peer_timestamp else t.sync_create_peer_timestamp end as sync_create_peer_timestamp,
                            case when (t.create_scope_local_id is null or t.create_scope_local_id <> @sync_scope_local_id) 
                               then t.local_create_peer_key else t.sync_create_peer_key end as sync_create_peer_key";
            sbChange.Append(o);
            sbTombstone.Append(o);
            // The right join keeps tracking rows whose base row is gone, so such rows still
            // appear, with null non-key columns.
            sbChange.Append(" from " + ti.Name + " c right join " + ti.Name + "_tracking t on (");
            sbChange.Append(on);
            sbChange.Append(")");
            // Only tombstones newer than @sync_min_timestamp are read; the change query carries no
            // timestamp filter of its own.
            sbTombstone.Append(" from  " + ti.Name + "_tracking t where t.sync_row_timestamp > @sync_min_timestamp and t.sync_row_is_tombstone=1");
            _selectStatement = sbChange.ToString();
            _tombsoneSelectStatement = sbTombstone.ToString();
        }
        #endregion
        #region Embeded calls
        /// <summary>
        /// Result only have changes
        /// </summary>
        internal string ActualQuery
        {
            get
            {
                return _selectStatement;
            }
        }
        /// <summary>
        /// Result on be tombstone entires
        /// </summary>
        internal string TombstoneQuery
        {
            get
            {
                return _tombsoneSelectStatement;
            }
        }

        internal string OrderBy
        {
            get
            {
                return " order by " + _orderBy;
            }
        }
        /// <summary>
        /// all pks fields
        /// </summary>
        internal List<string> PrimaryColumns
        {
            get
            {
                return _primaryColumns;
            }
        }
        /// <summary>
        /// All the Non pk
        /// </summary>
        internal List<string> NonPrimaryColumns
        {
            get
            {
                return _nonPrimaryColumns;
            }
        }
        internal string Union
        {
            get
            {
                return _union;
            }
        }
        #endregion
    }
}

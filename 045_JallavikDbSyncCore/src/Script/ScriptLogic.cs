/*
 * Turns a ScopeTable's columns into SQL fragments once, in the constructor, then fills named
 * templates from SQLTemplate with them to produce the tracking table, triggers and stored
 * procedures for that table. Columns fall into three groups: primary keys, non-key columns, and
 * foreign non-key columns, and each group feeds different fragments. Several fragments keep {0}
 * and {1} slots that each property fills with an alias prefix such as "t.", "i.", "c." or "@", so
 * one fragment serves joins, parameter comparisons and plain column lists. Most per-table
 * properties put a DropTrigger or DropProcedure script for the table name plus a suffix ahead of
 * the main script. The static members need no table.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Jallavik.DbSync.Core.Script.Template;

namespace Jallavik.DbSync.Core.Script
{
    [
    Serializable()
    ]
    internal class ScriptLogic
    {
        /// <summary>
        /// Column definitions for the tracking table. Each key appears as "[name] type length not
        /// null," and each foreign non-key column appears without "not null"; every entry ends in a
        /// comma.
        /// </summary>
        private string _trackingTable = string.Empty;
        /// <summary>
        /// Bracketed key names joined by commas, for example "[id],[lang]".
        /// </summary>
        private string _clusterKeys = string.Empty;
        private string _clusterKeysParam = string.Empty;
        /// <summary>
        /// Key parameters with their SQL type and length, used as procedure parameter declarations.
        /// </summary>
        private string _clusterKeysParamWithType = string.Empty;
        /// <summary>
        /// Parameter names for all key and non-key columns, keys first.
        /// </summary>
        private string _allColumnsParam = string.Empty;
        /// <summary>
        /// Typed parameters for all key and non-key columns, keys first.
        /// </summary>
        private string _allColumnsParamWithType = string.Empty;
        /// <summary>
        /// A chain of key equalities with {0} and {1} alias slots. For keys id and lang it reads
        /// "{0}[id]={1}[id] and {0}[lang]={1}[lang]", and formatting it with "t." and "i." gives
        /// "t.[id]=i.[id] and t.[lang]=i.[lang]".
        /// </summary>
        private string _joinKeys = string.Empty;
        /// <summary>
        /// Holds an IS NULL test for the first key only, with a {0} alias slot.
        /// </summary>
        private string _whereNull = string.Empty;
        private string _joinKeysParam = string.Empty;
        private string _tableName = string.Empty;
        private string _updateFields = string.Empty;
        /// <summary>
        /// The select list, with keys read from alias t and non-key columns from alias c.
        /// </summary>
        private string _selectFields = string.Empty;
        /// <summary>
        /// Keys followed by foreign non-key columns, each with a {0} alias slot.
        /// </summary>
        private string _selectPkFields = string.Empty;
        /// <summary>
        /// Bracketed keys followed by foreign non-key columns.
        /// </summary>
        private string _baseTableColumns = string.Empty;
        private string _baseTableColumnsParam = string.Empty;
        private string _baseTableColumnsParamWithType = string.Empty;
        /// <summary>
        /// Bracketed foreign non-key columns only.
        /// </summary>
        private string _baseTableColumnsForeignOnly = string.Empty;

        /// <summary>
        /// Fills the fourth slot of most templates. Nothing in this class changes its empty
        /// starting value.
        /// </summary>
        private string _withEncryption = "";
        /// <summary>
        /// Walks keys, then non-key columns, then foreign non-key columns. The foreign loop extends
        /// lists that the key loop opened, so keys always come first in them.
        /// </summary>
        internal ScriptLogic(ScopeTable ti)
        {
            StringBuilder ctrackingTable = new StringBuilder();
            StringBuilder cclusterKeys = new StringBuilder();
            StringBuilder callColumnsParam = new StringBuilder();
            StringBuilder callColumnsParamWithType = new StringBuilder();
            StringBuilder callColumnsParam2 = new StringBuilder();
            StringBuilder callColumnsParam3 = new StringBuilder();
            StringBuilder cjoinKeys = new StringBuilder();
            StringBuilder cwhereNull = new StringBuilder();
            StringBuilder cjoinKeysParam = new StringBuilder();
            StringBuilder cupdateFields = new StringBuilder();
            StringBuilder cselectFields = new StringBuilder();
            StringBuilder cselectPkFields = new StringBuilder();
            StringBuilder cbaseTableColumns = new StringBuilder();
            StringBuilder cbaseTableColumnsParam = new StringBuilder();
            StringBuilder cbaseTableColumnsParamWithType = new StringBuilder();
            StringBuilder cbaseTableColumnsForeignOnly = new StringBuilder();

            string ci_type = string.Empty;
            string ci_length = string.Empty;

            // A column marked both Primary and Foreign counts only as a key, which makes every
            // column in foreignColumns a non-key column.
            IEnumerable<ScopeColumn> pkColumns = ti.Columns.Cast<ScopeColumn>().Where<ScopeColumn>(ci => ci.Primary == true);
            IEnumerable<ScopeColumn> pkcColumns = ti.Columns.Cast<ScopeColumn>().Where<ScopeColumn>(ci => ci.Primary == false);
            IEnumerable<ScopeColumn> foreignColumns = ti.Columns.Cast<ScopeColumn>().Where<ScopeColumn>(ci => (ci.Foreign && ci.Primary == false));

            _tableName = ti.Name;

            foreach (ScopeColumn col in pkColumns)
            {
                // Type and length text come from Runtime. The tracking table puts a space between
                // them, while the parameter declarations join them directly.
                ci_type = Runtime.GetSqlType(col.Type);
                ci_length = Runtime.GetLength(col.Type.ToString(), col.Length);
                ctrackingTable.Append( "[" + col.Name  + "] " + ci_type + " " + ci_length + " not null,");
                // The first key opens each list without a leading separator. It alone starts the
                // IS NULL test.
                if (cclusterKeys.Length == 0)
                {
                    cclusterKeys.Append("[" + col.Name + "]");
                    cbaseTableColumns.Append("[" + col.Name + "]");
                    cselectPkFields.Append("{0}[" + col.Name + "]");
                    callColumnsParam.Append("@" + col.Name);
                    cbaseTableColumnsParam.Append("@" + col.Name);
                    cjoinKeys.Append("{0}[" + col.Name + "]={1}[" + col.Name + "]");
                    cjoinKeysParam.Append("{0}[" + col.Name + "]={1}" + col.Name + "");
                    callColumnsParamWithType.Append("@" + col.Name + " " + ci_type + ci_length + "");
                    cbaseTableColumnsParamWithType.Append("@" + col.Name + " " + ci_type + ci_length);
                    cwhereNull.Append("{0}[" + col.Name + "] IS NULL");
                }
                else
                {
                    cselectPkFields.Append(",{0}[" + col.Name + "]");
                    cclusterKeys.Append(",[" + col.Name + "]");
                    cbaseTableColumns.Append(",[" + col.Name + "]");
                    callColumnsParam.Append(",@" + col.Name);
                    cbaseTableColumnsParam.Append(",@" + col.Name);
                    cjoinKeys.Append(" and {0}[" + col.Name + "]={1}[" + col.Name + "]");
                    cjoinKeysParam.Append(" and {0}[" + col.Name + "]={1}" + col.Name + "");
                    callColumnsParamWithType.Append(",@" + col.Name + " " + ci_type + ci_length + "");
                    cbaseTableColumnsParamWithType.Append(",@" + col.Name + " " + ci_type + ci_length);
                }

                // Every select field gets a trailing comma, which is trimmed after all loops.
                cselectFields.Append("t.[" + col.Name + "],");
                // The all-columns lists take keys here and non-key columns in the next loop,
                // matching the order of the select list.
                if (callColumnsParam2.Length == 0)
                {
                    callColumnsParam2.Append("@" + col.Name + " " + ci_type + ci_length);
                }
                else
                {
                    callColumnsParam2.Append(",@" + col.Name + " " + ci_type + ci_length);
                }
                if (callColumnsParam3.Length == 0)
                {
                    callColumnsParam3.Append("@" + col.Name);
                }
                else
                {
                    callColumnsParam3.Append(",@" + col.Name);
                }
            }

            foreach (ScopeColumn col in pkcColumns)
            {
                ci_type = Runtime.GetSqlType(col.Type);
                ci_length = Runtime.GetLength(col.Type.ToString(), col.Length);

                cselectFields.Append("c.[" + col.Name + "],");
                if (callColumnsParam2.Length == 0)
                {
                    callColumnsParam2.Append("@" + col.Name + " " + ci_type + ci_length);
                }
                else
                {
                    callColumnsParam2.Append(",@" + col.Name + " " + ci_type + ci_length);
                }
                if (callColumnsParam3.Length == 0)
                {
                    callColumnsParam3.Append("@" + col.Name);
                }
                else
                {
                    callColumnsParam3.Append(",@" + col.Name);
                }
                // Every non-key column goes into the update list except staginghost_domain_name of
                // content_folder_tbl, with both names compared case-insensitively.
                if (ti.Name.ToLower() != "content_folder_tbl" || col.Name.ToLower() != "staginghost_domain_name")
                {
                    if (cupdateFields.Length == 0)
                    {
                        cupdateFields.Append("[" + col.Name + "]=@" + col.Name);
                    }
                    else
                    {
                        cupdateFields.Append(",[" + col.Name + "]=@" + col.Name);
                    }
                }
            }

            foreach (var col in foreignColumns)
            {
                ci_type = Runtime.GetSqlType(col.Type);
                ci_length = Runtime.GetLength(col.Type.ToString(), col.Length);

                // Foreign columns are added to the tracking table without "not null" and extend
                // the base-table and key-select lists, but not the join, parameter or cluster-key
                // lists.
                ctrackingTable.Append("[" + col.Name + "] " + ci_type + " " + ci_length + " ,");
                cselectPkFields.Append(",{0}[" + col.Name + "]");
                cbaseTableColumns.Append(",[" + col.Name + "]");
                if (cbaseTableColumnsForeignOnly.Length == 0)
                {
                    cbaseTableColumnsForeignOnly.Append("[" + col.Name + "]");
                }
                else
                {
                    cbaseTableColumnsForeignOnly.Append(",[" + col.Name + "]");
                }
            }

            // Removes the final comma; the step is skipped when the table has no columns.
            if (cselectFields.Length > 0)
            {
                cselectFields = cselectFields.Remove(cselectFields.Length - 1, 1);
            }

            _trackingTable = ctrackingTable.ToString();
            _clusterKeys = cclusterKeys.ToString();
            _clusterKeysParam = callColumnsParam.ToString();
            _clusterKeysParamWithType = callColumnsParamWithType.ToString();
            _allColumnsParam = callColumnsParam3.ToString();
            _allColumnsParamWithType = callColumnsParam2.ToString();
            _joinKeys = cjoinKeys.ToString();
            _whereNull = cwhereNull.ToString();
            _joinKeysParam = cjoinKeysParam.ToString();
            _updateFields = cupdateFields.ToString();
            _selectFields = cselectFields.ToString();
            _selectPkFields = cselectPkFields.ToString();
            _baseTableColumns = cbaseTableColumns.ToString();
            _baseTableColumnsParam = cbaseTableColumnsParam.ToString();
            _baseTableColumnsParamWithType = cbaseTableColumnsParamWithType.ToString();
            _baseTableColumnsForeignOnly = cbaseTableColumnsForeignOnly.ToString();
        }

        internal string AuditTable
        {
            get
            {
                // Tracking-table script. Unlike the trigger and procedure properties, it has no
                // drop header.
                string filter = string.Format(SQLTemplate.Get("Tracking"), "dbo", "sync", _tableName, _withEncryption, _trackingTable, _clusterKeys);
                return filter;
            }
        }

        internal string AuditInsert
        {
            get
            {
                // Joins the tracking alias t to trigger alias i, for example "t.[id]=i.[id]". The
                // last argument comes from Runtime for this table name.
                string filter = DropAuditHeader("_i") + "\n" + string.Format(SQLTemplate.Get("InsertTrigger"), "dbo", "sync", _tableName, _withEncryption, _baseTableColumns, string.Format(_joinKeys, "t.", "i."), Runtime.GetFolerMappingAliasColumn(_tableName));
                return filter;
            }
        }

        internal string AuditUpdate
        {
            get
            {
                // Same arguments as the insert trigger, with the "_u" name suffix and the
                // UpdateTrigger template.
                string filter = DropAuditHeader("_u") + "\n" + string.Format(SQLTemplate.Get("UpdateTrigger"), "dbo", "sync", _tableName, _withEncryption, _baseTableColumns, string.Format(_joinKeys, "t.", "i."), Runtime.GetFolerMappingAliasColumn(_tableName));
                return filter;
            }
        }

        internal string AuditDelete
        {
            get
            {
                // Passes the cluster keys instead of the base-table columns used by the insert and
                // update triggers.
                string filter = DropAuditHeader("_d") + "\n" + string.Format(SQLTemplate.Get("DeleteTrigger"), "dbo", "sync", _tableName, _withEncryption, _clusterKeys, string.Format(_joinKeys, "t.", "i."), Runtime.GetFolerMappingAliasColumn(_tableName));
                return filter;
            }
        }

        internal string SelectChanges
        {
            get
            {
                // Joins alias c to alias t on the keys, for example "c.[id]=t.[id]".
                string filter = DropLogicHeader("_selectchanges") + "\n" + string.Format(SQLTemplate.Get("SelectChanges"), "dbo", "sync", _tableName, _withEncryption, _selectFields, string.Format(_joinKeys, "c.", "t."));
                return filter;
            }
        }

        internal string SelectBiChanges
        {
            get
            {
                // Rewrites every "t." in the select list to "c.", so all fields read from alias c.
                // It passes the cluster-key list instead of a join chain.
                string filter = DropLogicHeader("_selectbichanges") + "\n" + string.Format(SQLTemplate.Get("SelectBiChanges"), "dbo", "sync", _tableName, _withEncryption, _selectFields.Replace("t.", "c."), _clusterKeys);
                return filter;
            }
        }

        internal string SelectRow
        {
            get
            {
                // When foreign non-key columns exist, a leading separator lets their list follow
                // the key parameter list in the last slot.
                if (!string.IsNullOrEmpty(_baseTableColumnsForeignOnly))
                {
                    _baseTableColumnsForeignOnly = " , " + _baseTableColumnsForeignOnly;
                }
                // The parameter chain formatted with "t." and "@" gives, for keys id and lang,
                // "t.[id]=@id and t.[lang]=@lang".
                string filter = DropLogicHeader("_selectrow") + "\n" + string.Format(SQLTemplate.Get("SelectRow"), "dbo", "sync", _tableName, _withEncryption, _clusterKeysParamWithType, _selectFields, string.Format(_joinKeys, "c.", "t."), string.Format(_joinKeysParam, "t.", "@"), _baseTableColumns, _clusterKeysParam + _baseTableColumnsForeignOnly);

                return filter;
            }
        }

        internal string UpdateRow
        {
            get
            {
                // With no updatable non-key columns, this uses ApplyEmptyUpdate with the fuller
                // argument set of the insert templates. Otherwise ApplyUpdate gets the typed
                // all-columns list, the update list and the key joins.
                if (string.IsNullOrEmpty(_updateFields))
                {
                    return DropLogicHeader("_byupdate") + "\n" + string.Format(SQLTemplate.Get("ApplyEmptyUpdate"), "dbo", "sync", _tableName, _withEncryption, _allColumnsParamWithType.Replace("t.", "c."), _clusterKeys, string.Format(_joinKeysParam, "t.", "@"), _selectFields.Replace("c.", "").Replace("t.", ""), _allColumnsParam, _updateFields, string.Format(_joinKeysParam, "c.", "@"));
                }
                else
                {
                    return DropLogicHeader("_byupdate") + "\n" + string.Format(SQLTemplate.Get("ApplyUpdate"), "dbo", "sync", _tableName, _withEncryption, _allColumnsParamWithType, _updateFields, string.Format(_joinKeys, "c.", "t."), string.Format(_joinKeysParam, "c.", "@"));
                }
            }
        }

        internal string InsertRow
        {
            get
            {
                // Both branches pass the same arguments and differ only in the template, chosen by
                // whether an update list exists. The alias prefixes are stripped from the select
                // fields so they read as bare column names.
                if (string.IsNullOrEmpty(_updateFields))
                {
                    return DropLogicHeader("_byinsert") + "\n" + string.Format(SQLTemplate.Get("ApplyEmptyInsert"), "dbo", "sync", _tableName, _withEncryption, _allColumnsParamWithType.Replace("t.", "c."), _clusterKeys, string.Format(_joinKeysParam, "t.", "@"), _selectFields.Replace("c.", "").Replace("t.", ""), _allColumnsParam, _updateFields, string.Format(_joinKeysParam, "c.", "@"));
                }
                else
                {
                    return DropLogicHeader("_byinsert") + "\n" + string.Format(SQLTemplate.Get("ApplyInsert"), "dbo", "sync", _tableName, _withEncryption, _allColumnsParamWithType.Replace("t.", "c."), _clusterKeys, string.Format(_joinKeysParam, "t.", "@"), _selectFields.Replace("c.", "").Replace("t.", ""), _allColumnsParam, _updateFields, string.Format(_joinKeysParam, "c.", "@"));
                }
            }
        }

        internal string HandleExistingData
        {
            get
            {
                // No drop header, and an empty string fills the fourth slot. Key and foreign
                // fields read from alias c, and the IS NULL test checks only the first key on
                // alias t.
                return string.Format(SQLTemplate.Get("HandleExistingData"), "dbo", "sync", _tableName, "", string.Format(_selectPkFields, "c."), string.Format(_joinKeys, "c.", "t."), string.Format(_whereNull, "t."));
            }
        }

        internal string DeleteRow
        {
            get
            {
                // The key-to-parameter chain appears twice, once against alias t and once with no
                // prefix, such as "[id]=@id".
                return DropLogicHeader("_bydelete") + "\n" + string.Format(SQLTemplate.Get("ApplyDelete"), "dbo", "sync", _tableName, _withEncryption, _clusterKeysParamWithType, string.Format(_joinKeys, "c.", "t."), string.Format(_joinKeysParam, "t.", "@"), string.Format(_joinKeysParam, "", "@"));
            }
        }

        internal string MetadataInsert
        {
            get
            {
                // Needs only key information: typed key parameters, the key-to-parameter chain on
                // t, and the plain key and parameter lists.
                string filter = DropLogicHeader("_insertmetadata") + "\n" + string.Format(SQLTemplate.Get("InsertMetadata"), "dbo", "sync", _tableName, _withEncryption, _clusterKeysParamWithType, string.Format(_joinKeysParam, "t.", "@"), _clusterKeys, _clusterKeysParam);
                return filter;
            }
        }

        internal string MetadataUpdate
        {
            get
            {
                // Formatting with an empty prefix compares bare key columns to parameters.
                string filter = DropLogicHeader("_updatemetadata") + "\n" + string.Format(SQLTemplate.Get("UpdateMetadata"), "dbo", "sync", _tableName, _withEncryption, _clusterKeysParamWithType, string.Format(_joinKeysParam, "", "@"));
                return filter;
            }
        }

        internal string MetadataDelete
        {
            get
            {
                string filter = DropLogicHeader("_deletemetadata") + "\n" + string.Format(SQLTemplate.Get("DeleteMetadata"), "dbo", "sync", _tableName, _withEncryption, _clusterKeysParamWithType, string.Format(_joinKeysParam, "", "@"));

                return filter;
            }
        }

        internal string MetadataSelect
        {
            get
            {
                // Needs only the cluster-key list.
                string filter = DropLogicHeader("_selectmetadata") + "\n" + string.Format(SQLTemplate.Get("SelectMetadata"), "dbo", "sync", _tableName, _withEncryption, _clusterKeys);
                return filter;
            }
        }

        internal string Tombstone
        {
            get
            {
                string filter = DropLogicHeader("_selecttombstones") + "\n" + string.Format(SQLTemplate.Get("SelectTombstone"), "dbo", "sync", _tableName, _withEncryption, _clusterKeys);
                return filter;
            }
        }

        /// <summary>
        /// Static: a drop script for a fixed procedure name followed by the create script. The
        /// empty strings fill the table-name and fourth slots.
        /// </summary>
        internal static string SelectSharedScope
        {
            get
            {
                string filter = string.Format(SQLTemplate.Get("DropProcedure"), "dbo", "sync", "selectsharedscopes") + "\n" + string.Format(SQLTemplate.Get("SelectSharedScope"), "dbo", "sync", "", "");
                return filter;
            }
        }

        /// <summary>
        /// Static script with no drop header.
        /// </summary>
        internal static string ScopeTable
        {
            get
            {
                string filter = string.Format(SQLTemplate.Get("ScopeTable"), "dbo", "sync", "", "");
                return filter;
            }
        }

        internal static string SelectTableMaxTimestamp
        {
            get
            {
                string filter = string.Format(SQLTemplate.Get("DropProcedure"), "dbo", "sync", "selectmaxtableversion") + "\n" + string.Format(SQLTemplate.Get("SelectTableMaxTimestamp"), "dbo", "sync", "", "");
                return filter;
            }
        }

        /// <summary>
        /// The id fills slot 4 and the scope name fills slot 5, inserted as given. The int is
        /// formatted with the current culture.
        /// </summary>
        internal static string ScopeInsert(string scopename, int localid)
        {
            string filter = string.Format(SQLTemplate.Get("ScopeInsert"), "dbo", "sync", "", "", localid, scopename);
            return filter;
        }

        /// <summary>
        /// Formats the DropTrigger template for the table name plus a suffix, so table x with "_i"
        /// gives the name x_i.
        /// </summary>
        private string DropAuditHeader(string v)
        {
            return string.Format(SQLTemplate.Get("DropTrigger"), "dbo", "sync", _tableName + v);
        }

        /// <summary>
        /// Formats the DropProcedure template for the table name plus a suffix, such as
        /// "_bydelete".
        /// </summary>
        private string DropLogicHeader(string v)
        {
            return string.Format(SQLTemplate.Get("DropProcedure"), "dbo", "sync", _tableName + v);
        }
    }
}

/*
 * Turns a session's scope and its table descriptions into the named provisioning scripts for that
 * scope. GetScript walks the tables in collection order, creating one ScriptLogic per table and
 * appending its pieces to separate builders by kind. The scope-wide pieces are added once
 * afterwards. Each call builds a new dictionary, and the engine keeps only the two references
 * passed to its constructor.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Jallavik.DbSync.Core.Script.Template;
namespace Jallavik.DbSync.Core.Script
{
    [Serializable]
    internal class ScriptEngine
    {
        /// <summary>
        /// Session information
        /// </summary>
        SyncSessionData _request;
        /// <summary>
        /// Scope description
        /// </summary>
        ScopeTableCollection _scopeDescription;

        internal ScriptEngine(SyncSessionData request, ScopeTableCollection scopeDescription)
        {
            _request = request;
            _scopeDescription = scopeDescription;
        }

       /// <summary>
       /// The keys are Table, Logic, Audit, Scope, Truncate, HandleExisting, TruncateTracking and
       /// DeleteSchedulerRows. The last two are fixed statements that do not depend on the tables.
       /// </summary>
       internal Dictionary<string, string> GetScript()
        {
            Dictionary<string, string> scriptParts = new Dictionary<string, string>();
            StringBuilder sbTable = new StringBuilder();
            StringBuilder sbLogic = new StringBuilder();
            StringBuilder sbAudit = new StringBuilder();
            StringBuilder sbScope = new StringBuilder();
            StringBuilder sbTruncate = new StringBuilder();
            StringBuilder sbDel = new StringBuilder();
            // The Truncate script is bracketed by disabling all triggers here and re-enabling them
            // after the deletes, so the deletes do not fire them.
            sbTruncate.Append(SQLTemplate.Get("DisableAllTrigger"));
            //Always enable all triggers will be by sync framework, hence there is no worries.
            sbScope.Append(ScriptLogic.ScopeTable);
            // The scope row gets its local id from Runtime.ScopeLocalId, which is 0 for an unknown
            // scope name, or for an id above 7 on a site version without local stage sync.
            sbScope.Append(ScriptLogic.ScopeInsert(_request.ScopeName, Runtime.ScopeLocalId(_request.ScopeName, _request.LocalSiteVersion)));
            ScriptLogic ts;
            foreach (ScopeTable t in _scopeDescription)
            {
                ts = new ScriptLogic(t);
                sbTable.Append(ts.AuditTable);
                sbDel.Append(ts.HandleExistingData);
                sbAudit.Append(ts.AuditInsert);
                sbAudit.Append(ts.AuditUpdate);
                sbAudit.Append(ts.AuditDelete);
                // Per-table logic pieces are appended in this fixed order for every table; the
                // shared SelectSharedScope and SelectTableMaxTimestamp texts follow once, after
                // the loop.
                sbLogic.Append(ts.SelectChanges);
                sbLogic.Append(ts.SelectBiChanges);
                sbLogic.Append(ts.SelectRow);
                sbLogic.Append(ts.InsertRow);
                sbLogic.Append(ts.UpdateRow);
                sbLogic.Append(ts.DeleteRow);
                sbLogic.Append(ts.MetadataInsert);
                sbLogic.Append(ts.MetadataUpdate);
                sbLogic.Append(ts.MetadataDelete);
                sbLogic.Append(ts.MetadataSelect);
                sbLogic.Append(ts.Tombstone);
            }
            // truncate all the table in reverse order,so that we donot break foreign key constraint.
            for (int i = _scopeDescription.Count - 1; i >= 0; i--)
                sbTruncate.Append("delete from  " + _scopeDescription[i].Name + ";");
            sbTruncate.Append(SQLTemplate.Get("EnableAllTrigger"));
            sbLogic.Append(ScriptLogic.SelectSharedScope);
            sbLogic.Append(ScriptLogic.SelectTableMaxTimestamp);
            scriptParts.Add("Table", sbTable.ToString());
            scriptParts.Add("Logic", sbLogic.ToString());
            scriptParts.Add("Audit", sbAudit.ToString());
            scriptParts.Add("Scope", sbScope.ToString());
            scriptParts.Add("Truncate", sbTruncate.ToString());
            scriptParts.Add("HandleExisting", sbDel.ToString());
            scriptParts.Add("TruncateTracking", "exec [dbo].[cms_remove_all_sync_components]");
            scriptParts.Add("DeleteSchedulerRows", "delete from cmsentity_syncstatus_tbl;delete from scheduler;");
            return scriptParts;
        }
    }
}

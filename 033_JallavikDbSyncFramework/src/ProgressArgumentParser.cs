/*
 * Formats the sync orchestrator's state changes, selected and applied change sets, spooled and
 * applied batches, and final per-direction counts into single log lines. Each Parse overload reads
 * only the event arguments it is given. The two change-set overloads share ParseContext, which
 * appends the scope name and a row count for each table.
 */
using System;
using System.Data;
using System.Text;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

namespace Jallavik.DbSync.Framework
{
    /// <summary>Turns the progress events of a database sync into the lines of its log.</summary>
    internal static class ProgressArgumentParser
    {
        internal static string Parse(SyncOrchestratorStateChangedEventArgs e)
        {
            return string.Format("Sync state changed from {0} to {1}.", e.OldState, e.NewState);
        }

        internal static string Parse(DbChangesSelectedEventArgs e)
        {
            return "Changes selected" + ParseContext(e.Context);
        }

        internal static string Parse(DbChangesAppliedEventArgs e)
        {
            return "Changes applied" + ParseContext(e.Context);
        }

        internal static string Parse(DbBatchSpooledEventArgs e)
        {
            return string.Format("Batch {0} spooled to '{1}'.", e.CurrentBatchNumber, e.BatchFileName);
        }

        internal static string Parse(DbBatchAppliedEventArgs e)
        {
            return string.Format("Batch {0} applied.", e.CurrentBatchNumber);
        }

        /// <summary>One line: the time the sync took and the counts of each direction.</summary>
        internal static string ParseStageStatistics(DateTime startTime, DateTime endTime, int downloadApplied, int downloadFailed, int downloadTotal,
            int uploadApplied, int uploadFailed, int uploadTotal)
        {
            // The third value is the elapsed TimeSpan: a start of 10:00:00 and an end of 10:02:30
            // print as 00:02:30. The u format writes both times in the universal sortable pattern
            // but does not convert them to UTC.
            return string.Format("Sync from {0:u} to {1:u} ({2}): download {3} applied, {4} failed of {5}; upload {6} applied, {7} failed of {8}.",
                startTime, endTime, endTime - startTime, downloadApplied, downloadFailed, downloadTotal, uploadApplied, uploadFailed, uploadTotal);
        }

        /// <summary>The scope and each table with its number of rows, e.g. " in scope 'content': [content 3]."</summary>
        private static string ParseContext(DbSyncContext context)
        {
            StringBuilder line = new StringBuilder();
            // With a null context the suffix is only the period, so the line reads e.g. "Changes
            // selected."
            if (context != null)
            {
                line.AppendFormat(" in scope '{0}':", context.ScopeName);
                // A context without a DataSet still names its scope, e.g. " in scope 'content':."
                if (context.DataSet != null)
                {
                    foreach (DataTable table in context.DataSet.Tables)
                        line.AppendFormat(" [{0} {1}]", table.TableName, table.Rows.Count);
                }
            }
            return line.Append('.').ToString();
        }
    }
}

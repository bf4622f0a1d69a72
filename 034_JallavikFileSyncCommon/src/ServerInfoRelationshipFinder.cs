/*
 * Gathers the server info rows linked to a sync relationship by shared connection strings and
 * gives them one relationship token. GetRelatedRows finds rows whose connection or remote
 * connection equals either connection of a detail. GetDistantlyRelatedRows widens that set from
 * the direct rows. It then pulls in leftover rows that match an already related row, through
 * FindExtremeNonRelatedRows and ExtremeNonRelatedRowCheck, and finally adds leftover rows that
 * carry one of the ordered tokens. The caller's indirectlyRelatedServerInfos list is filled in
 * place, and ContainsSameDBRelationshipItem guards every add.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Common
{
    public static class ServerInfoRelationshipFinder
    {
        public static List<SyncServerInfo> GetRelatedRows(List<SyncServerInfo> listTobeSearched, ISyncRelationDetail detail)
        {
            // A row matches when any of the four pairings of its ConnectionInfo and
            // RemoteConnectionInfo with the detail's two connections is equal under
            // ConnStringHelper.AreEqual.
            return listTobeSearched
                .Where(p => ConnStringHelper.AreEqual(p.ConnectionInfo, detail.RemoteConnectionInfo)
                        || ConnStringHelper.AreEqual(p.ConnectionInfo, detail.ConnectionInfo)
                        || ConnStringHelper.AreEqual(p.RemoteConnectionInfo, detail.RemoteConnectionInfo)
                        || ConnStringHelper.AreEqual(p.RemoteConnectionInfo, detail.ConnectionInfo)
                 )
                 .ToList();
        }

        public static DistantlyRelatedRowInfo GetDistantlyRelatedRows(List<SyncServerInfo> directlyRelatedServerInfos, List<SyncServerInfo> indirectlyRelatedServerInfos, List<SyncServerInfo> allServerInfos, ISyncRelationDetail syncRelationDetail)
        {
            // get etablished relationships
            DistantlyRelatedRowInfo info = new DistantlyRelatedRowInfo();
            List<SyncServerInfo> tmp = new List<SyncServerInfo>(directlyRelatedServerInfos);
            // info.AllRelatedRows holds this same list object, so rows added to it below show up
            // in the returned info.
            List<SyncServerInfo> allRelatedServerInfos = new List<SyncServerInfo>(directlyRelatedServerInfos);
            int count = allServerInfos.Count;
            info.AllRelatedRows = allRelatedServerInfos;

            // look for new/different relationships
            for (int i = 0; i < count; i++)
            {
                // for each new item so let's first get the related rows
                foreach (SyncServerInfo outInfo in tmp)
                {
                    // Each row is passed as the detail here, so a neighbour of a direct row is
                    // found through either of that row's connections.
                    List<SyncServerInfo> rows = GetRelatedRows(allServerInfos, outInfo);
                    foreach (SyncServerInfo row in rows)
                    {
                        // get the relation;
                        if (! SyncServerInfo.ContainsSameDBRelationshipItem(directlyRelatedServerInfos, row))
                        {
                            // Direct rows are skipped, and only new neighbours go into both the
                            // overall list and the caller's indirect list.
                            if (!SyncServerInfo.ContainsSameDBRelationshipItem(allRelatedServerInfos, row))
                            {
                                allRelatedServerInfos.Add(row);
                            }

                            if (!SyncServerInfo.ContainsSameDBRelationshipItem(indirectlyRelatedServerInfos, row))
                            {
                                indirectlyRelatedServerInfos.Add(row);
                            }
                        }
                    }
                }

                tmp.Clear();
                tmp = new List<SyncServerInfo>(directlyRelatedServerInfos);
            }

            List<SyncServerInfo> nonRelatedRows = allServerInfos.Where(p => !SyncServerInfo.ContainsSameDBRelationshipItem(allRelatedServerInfos, p)).ToList();

            if (nonRelatedRows != null && nonRelatedRows.Count > 0)
            {
                // now look for odd rows not related yet (non-remote filesync update related, or without update between relation etc) 
                int nonRelatedRowCount = nonRelatedRows.Count;
                // Each call can move rows into allRelatedServerInfos, so a later call can link a
                // row that only matches a row moved in earlier. Repeating the call once per
                // leftover row allows for chains that many rows deep.
                for (int i = 0; i < nonRelatedRowCount; i++)
                {
                    // for each non-related row let's first get the related rows
                    FindExtremeNonRelatedRows(nonRelatedRows, allRelatedServerInfos, syncRelationDetail, indirectlyRelatedServerInfos);
                }
            }

            // update existing relationship tokens
            info.OrderedRelationshipTokens = RelationshipTokenFinder.GetOrderedRelationshipTokens(allRelatedServerInfos, syncRelationDetail.RelationshipToken);

            // Tokens come back ordered from RelationshipTokenFinder, and the first one becomes the
            // primary token below.
            List<Guid> tokens = new List<Guid>();
            if (info.OrderedRelationshipTokens != null && info.OrderedRelationshipTokens.Count > 0)
            {
                tokens = info.OrderedRelationshipTokens.Select(p => p.Value).ToList();
            }

            if (nonRelatedRows != null && nonRelatedRows.Count > 0 && tokens != null && tokens.Count > 0)
            {
                // Only leftover rows whose token is non-empty and among the ordered tokens join
                // the related rows.
                nonRelatedRows = nonRelatedRows.Where(p => p.RelationshipToken != null && p.RelationshipToken.Value !=Guid.Empty && tokens.Contains(p.RelationshipToken.Value)).ToList();

                // Walking from the end keeps the Remove at the foot of the loop from shifting rows
                // not yet visited; every filtered row is added and then removed.
                for (int r = nonRelatedRows.Count - 1; r > -1; r--)
                {
                    if (!SyncServerInfo.ContainsSameDBRelationshipItem(allRelatedServerInfos, nonRelatedRows[r]))
                    {
                        allRelatedServerInfos.Add(nonRelatedRows[r]);
                    }

                    if (!SyncServerInfo.ContainsSameDBRelationshipItem(indirectlyRelatedServerInfos, nonRelatedRows[r]))
                    {
                        indirectlyRelatedServerInfos.Add(nonRelatedRows[r]);
                    }

                    nonRelatedRows.Remove(nonRelatedRows[r]);
                }
            }

            Guid? syncRelationshipToken = null;
            if (tokens != null && tokens.Count > 0)
            {
                // The first ordered token is the primary one; with no tokens the primary stays
                // unset and no row is stamped.
                syncRelationshipToken = tokens[0];
                info.PrimaryRelationshipToken = syncRelationshipToken;
            }

            if (syncRelationshipToken != null && syncRelationshipToken.Value != Guid.Empty)
            {
                // Every related row, direct or found, gets the primary token, and its remote
                // server url then goes through EnsureValidityOfRemoteServerUrl.
                for (int p = 0; p < allRelatedServerInfos.Count; p++)
                {
                    allRelatedServerInfos[p].SetRelationshipToken(syncRelationshipToken);
                    SyncServerInfo.EnsureValidityOfRemoteServerUrl(allRelatedServerInfos[p]);
                }
            }

            return info;
        }

        private static void FindExtremeNonRelatedRows(List<SyncServerInfo> nonRelatedRows, List<SyncServerInfo> allRelatedServerInfos, ISyncRelationDetail syncRelationDetail, List<SyncServerInfo> indirectlyRelatedServerInfos)
        {
            if (nonRelatedRows.Count == 0)
            {
                return;
            }

            // ExtremeNonRelatedRowCheck removes a matched row from nonRelatedRows during these
            // loops, so each index is checked against the current Count. In the forward pass, the
            // row that slides into a removed row's slot is passed over, and the backward pass then
            // checks it.
            for (int i = 0; i < nonRelatedRows.Count; i++)
            {
                if (i < nonRelatedRows.Count)
                {
                    ExtremeNonRelatedRowCheck(nonRelatedRows[i], nonRelatedRows, allRelatedServerInfos, syncRelationDetail, indirectlyRelatedServerInfos);
                }
            }

            // The forward pass may have moved every row out.
            if (nonRelatedRows.Count == 0)
            {
                return;
            }

            for (int i = nonRelatedRows.Count - 1; i > -1; i--)
            {
                if (i < nonRelatedRows.Count)
                {
                    ExtremeNonRelatedRowCheck(nonRelatedRows[i], nonRelatedRows, allRelatedServerInfos, syncRelationDetail, indirectlyRelatedServerInfos);
                }
            }
        }

        private static void ExtremeNonRelatedRowCheck(SyncServerInfo nonRelatedRow, List<SyncServerInfo> nonRelatedRows, List<SyncServerInfo> allRelatedServerInfos, ISyncRelationDetail syncRelationDetail, List<SyncServerInfo> indirectlyRelatedServerInfos)
        {
            // A match with any related row counts, using ConfigStringComparer.AreEqual over the
            // same four connection pairings that GetRelatedRows checks; the first match is enough.
            SyncServerInfo matchingRow = allRelatedServerInfos.Where(p => ConfigStringComparer.AreEqual(nonRelatedRow.ConnectionInfo, p.ConnectionInfo)
                    || ConfigStringComparer.AreEqual(nonRelatedRow.ConnectionInfo, p.RemoteConnectionInfo)
                    || ConfigStringComparer.AreEqual(nonRelatedRow.RemoteConnectionInfo, p.ConnectionInfo)
                    || ConfigStringComparer.AreEqual(nonRelatedRow.RemoteConnectionInfo, p.RemoteConnectionInfo)
                 ).FirstOrDefault();

            if (matchingRow != null)
            {
                // we found a match let's add the non-related row info into the list of related rows
                if (!SyncServerInfo.ContainsSameDBRelationshipItem(allRelatedServerInfos, nonRelatedRow))
                {
                    allRelatedServerInfos.Add(nonRelatedRow);
                }

                if (!SyncServerInfo.ContainsSameDBRelationshipItem(indirectlyRelatedServerInfos, nonRelatedRow))
                {
                    indirectlyRelatedServerInfos.Add(nonRelatedRow);
                }

                // Removing the row from the leftover list keeps later passes from checking it
                // again.
                nonRelatedRows.Remove(nonRelatedRow);
            }
        }
    }
}

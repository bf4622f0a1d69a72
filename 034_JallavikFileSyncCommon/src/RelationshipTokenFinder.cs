/*
 * Picks relationship tokens for a group of related sync rows by how often each token occurs.
 * GetRelationshipTokenLookUp counts each non-null, non-empty token across the rows and adds one
 * more for an extra token passed in. The ordered and primary lookups sort that count table from
 * most to least frequent, then return the whole list or its first entry.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Linq;
    using System.Collections.Generic;

    /// <summary>
    /// Helper class to find related information.
    /// </summary>
    public static class RelationshipTokenFinder
    {
        /// <summary>
        /// Find rows with relationship tokens.
        /// </summary>
        public static List<SyncServerInfo> GetRowsWithRelationshipToken(List<SyncServerInfo> allRelatedServerInfos)
        {
            // Null and Guid.Empty both count as having no token. The list itself must not be null,
            // because Where throws on a null source.
            return allRelatedServerInfos.Where(p => p.RelationshipToken != null && p.RelationshipToken != Guid.Empty).ToList();
        }

        /// <summary>
        /// Get relationship hash table for the list
        /// </summary>
        public static Dictionary<Guid?, int> GetRelationshipTokenLookUp(List<SyncServerInfo> allRelatedServerInfos, Guid? relationshipToken)
        {
            Dictionary<Guid?, int> tokenLookUp = new Dictionary<Guid?, int>();

            List<SyncServerInfo> relatedServerInfosWithToken = GetRowsWithRelationshipToken(allRelatedServerInfos);

            if (relatedServerInfosWithToken != null && relatedServerInfosWithToken.Count > 0)
            {
                List<Guid?> tokens = relatedServerInfosWithToken.Where(p => p.RelationshipToken != null && p.RelationshipToken != Guid.Empty).Select(p => p.RelationshipToken).Distinct().ToList();
                for (int i = 0; i < tokens.Count; i++)
                {
                    // Each distinct token maps to its row count: rows with tokens A, A, B and one
                    // null give {A: 2, B: 1}.
                    tokenLookUp.Add(tokens[i], relatedServerInfosWithToken.Where(p => p.RelationshipToken == tokens[i]).Count());
                }
            }

            // The caller's own token counts as one more occurrence. With B passed in, the table
            // above becomes {A: 2, B: 2}.
            if (relationshipToken != null && relationshipToken != Guid.Empty)
            {
                if (!tokenLookUp.ContainsKey(relationshipToken))
                {
                    tokenLookUp.Add(relationshipToken, 1);
                }
                else
                {
                    tokenLookUp[relationshipToken] = tokenLookUp[relationshipToken] + 1;
                }
            }
            return tokenLookUp;
        }

        /// <summary>
        /// Get all distinct relationship tokens (based on frequency)
        /// </summary>
        public static List<Guid?> GetOrderedRelationshipTokens(List<SyncServerInfo> allRelatedServerInfos, Guid? relationshipToken)
        {
            Dictionary<Guid?, int> tokenLookUp = GetRelationshipTokenLookUp(allRelatedServerInfos, relationshipToken);
            return GetOrderedRelationshipTokens(tokenLookUp);
        }

        /// <summary>
        /// Get the most frequent relationship token.
        /// </summary>
        public static Guid? GetPrimaryRelationshipToken(List<SyncServerInfo> allRelatedServerInfos, Guid? relationshipToken)
        {
            Dictionary<Guid?, int> tokenLookUp = GetRelationshipTokenLookUp(allRelatedServerInfos, relationshipToken);

            List<Guid?> orderedRelationshipTokens = GetOrderedRelationshipTokens(tokenLookUp);

            if (orderedRelationshipTokens != null && orderedRelationshipTokens.Count > 0)
                return orderedRelationshipTokens[0];

            // Null when neither the rows nor the passed token carry a usable token.
            return null;
        }

        /// <summary>
        /// Get ordered relationship token (tokens can be the same -> should not happen, just using linq distinct) 
        /// </summary>
        public static List<Guid?> GetOrderedRelationshipTokens(Dictionary<Guid?, int> tokenLookUp)
        {
            if (tokenLookUp == null || tokenLookUp.Count == 0)
            {
                return new List<Guid?>();
            }

            // OrderByDescending is stable, so tokens with equal counts keep the dictionary's
            // enumeration order. That order decides the primary token in a tie such as A and B
            // above.
            return tokenLookUp.Where(p => p.Key != null && p.Key != Guid.Empty).OrderByDescending(p => p.Value).Select(p => p.Key).ToList();
        }
    }
}

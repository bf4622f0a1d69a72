/*
 * Answers a peer's request for the target of a page alias. It unpacks the alias name, language id,
 * site id, peer name and peer database name from the parameter array. It then resolves a
 * connection string name for that peer database, runs GetAliasTargetDetailsHandler and returns the
 * first record as a serialized GetAliasTargetDetailsEntity. Every failure path returns null, and
 * so does an empty result, so callers can't tell these cases apart.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// This request handler will fetch information about a page target based on the page alias name.
    /// </summary>
    static class GetAliasTargetDetailsAction
    {
        #region HandleRequestForPeer
        internal static byte[] HandleRequestForPeer(object[] realParameters)
        {
            if (realParameters.Length < 5)
                return null;

            GetAliasTargetDetailsHandler handler = new GetAliasTargetDetailsHandler();
            GetAliasTargetDetailsParameter entityDataSource = new GetAliasTargetDetailsParameter();
            if (realParameters[0] == null)
                return null;

            string aliasName = realParameters[0].ToString();
            // These are unboxing casts: index 1 must hold a boxed int and index 2 a boxed long.
            // For example, a boxed int of 5 at index 2 throws InvalidCastException instead of
            // returning null.
            int languageId = (int)realParameters[1];
            long siteId = (long)realParameters[2];

            string peerName = realParameters[3].ToString();
            string peerDBName = realParameters[4].ToString();

            entityDataSource.AliasName = aliasName;
            entityDataSource.LanguageId = languageId;
            entityDataSource.SiteId = siteId;

            string connectionName = null;
            if (ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, peerName, peerDBName, out connectionName))
            {
                entityDataSource.ConnectionStringName = connectionName;

                GetAliasTargetDetailsResult dataResult = handler.Execute(entityDataSource);
                if (dataResult != null && dataResult.IsSuccessful())
                {
                    if (dataResult.Records != null && dataResult.Records.Count > 0)
                    {
                        return BinaryObjectSerializer<GetAliasTargetDetailsEntity>.Serialize(dataResult.Records[0]);
                    }
                }
            }

            return null;
        }

        #endregion
    }
}

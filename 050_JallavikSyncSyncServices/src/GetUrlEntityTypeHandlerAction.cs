using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// This request handler accepts a <see cref="ContentDependencyLink"/>, which contains the Url referenced in a HTML body and queries the
    /// Database to determine what ObjectType the linked resource represents.
    /// </summary>
    static class GetUrlEntityTypeHandlerAction
    {
        /// <summary>
        /// There will be three realParameters
        /// </summary>
        internal static byte[] HandleRequestForPeer(object[] realParameters)
        {
            if (realParameters.Length < 3)
                return null;

            List<string> listOfUrls = new List<string>();
            GetUrlEntityTypeHandler handler = new GetUrlEntityTypeHandler();
            GetUrlEntityTypeParameter entityDataSource = new GetUrlEntityTypeParameter();

            ContentDependencyLink link = realParameters[0] as ContentDependencyLink;
            if (link == null)
                return null;

            entityDataSource.LinkUrl = link.FullLinkUrl;

            string connectionName = null;
            if (ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, realParameters[1].ToString(), realParameters[2].ToString(), out connectionName))
            {
                entityDataSource.ConnectionStringName = connectionName;
            }

            GetUrlEntityTypeResult dataResult = (GetUrlEntityTypeResult)handler.Execute(entityDataSource);
            listOfUrls.Add(entityDataSource.LinkUrl);

            if (null != dataResult && dataResult.IsSuccessful())
            {
                if (dataResult.Records != null && dataResult.Records.Count > 0)
                {
                    return BinaryObjectSerializer<GetUrlEntityTypeEntity>.Serialize(dataResult.Records[0]);
                }

                #region Handle Slashes at the front of a comparison string
                // We were unable to find anything like the requested string. Handle the case where the query string is itself "/library/2584.aspx"
                // We need to compare "/library/2584.aspx" and "library/2584.aspx" - " 2584.aspx" - "2584.aspx" to find out if we have any dependency
                // matches to the full link url and the query string, both in and out of context.

                if (link.FullLinkUrl.StartsWith("/"))
                {
                    DebugWriter.WriteLine("contentdp", string.Format("Could not find library row match for: {0}", entityDataSource.LinkUrl));
                    entityDataSource.LinkUrl = link.FullLinkUrl.Substring(1, entityDataSource.LinkUrl.Length - 1); // Remove the first slash from the Url.
                    if (listOfUrls.Contains(entityDataSource.LinkUrl))
                        return null;

                    dataResult = (GetUrlEntityTypeResult)handler.Execute(entityDataSource);
                    listOfUrls.Add(entityDataSource.LinkUrl);

                    if (dataResult.IsSuccessful() && dataResult.Records.Count > 0)
                        return BinaryObjectSerializer<GetUrlEntityTypeEntity>.Serialize(dataResult.Records[0]);

                    DebugWriter.WriteLine("contentdp", string.Format("Could not find library row match for: {0}", entityDataSource.LinkUrl));

                    // Use only the file name portion.
                    entityDataSource.LinkUrl = link.GetFileNameWithQueryString();
                    if (listOfUrls.Contains(entityDataSource.LinkUrl))
                        return null;

                    dataResult = (GetUrlEntityTypeResult)handler.Execute(entityDataSource);
                    listOfUrls.Add(entityDataSource.LinkUrl);

                    if (dataResult.IsSuccessful() && dataResult.Records.Count > 0)
                        return BinaryObjectSerializer<GetUrlEntityTypeEntity>.Serialize(dataResult.Records[0]);

                    DebugWriter.WriteLine("contentdp", string.Format("Could not find library row match for: {0}", entityDataSource.LinkUrl));

                    // Remove the first character - this might be the slash, might not be.
                    entityDataSource.LinkUrl = link.GetFileNameWithQueryString().Substring(1, link.GetFileNameWithQueryString().Length - 1);
                    if (listOfUrls.Contains(entityDataSource.LinkUrl))
                        return null;

                    dataResult = (GetUrlEntityTypeResult)handler.Execute(entityDataSource);
                    listOfUrls.Add(entityDataSource.LinkUrl);

                    if (dataResult.IsSuccessful() && dataResult.Records.Count > 0)
                        return BinaryObjectSerializer<GetUrlEntityTypeEntity>.Serialize(dataResult.Records[0]);
                }
                #endregion
            }

            return null;
        }
    }
}

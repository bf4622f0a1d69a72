using System;
using System.Globalization;
using System.Xml;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Handles a LOCK request. With a lockinfo body it takes a new write lock on the item, or on
    /// an unmapped name in an existing folder, which makes a lock-null item there; without a body
    /// it refreshes the lock whose token the If header holds. The answer carries the lock.
    /// </summary>
    internal class EkDavLock : EkDav
    {
        public EkDavLock(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) :
            base(core, request, response)
        {
        }

        public override void HandleRequest()
        {
            string path = UrlFragment();
            IEkFolderPathItem item = GetFolderPathItem(path);
            XmlDocument body = ReadXmlBody();
            EkLockInfo lockInfo = new EkLockInfo();
            EkDAVResponse result;

            lockInfo.Timeout = TimeoutHeader();

            if (body == null)
            {
                CheckFolderPathItem(item);
                IEkLock lockItem = LockItem(item);

                if (request.ClientLockTokens.Count == 0)
                {
                    throw new EkDavProtocolException(400, "Bad Request");
                }

                lockInfo.Token = request.ClientLockTokens[0];
                result = lockItem.RefreshLock(ref lockInfo);
            }
            else
            {
                XmlNamespaceManager xmlnsmgr = DavNamespace(body);
                if (body.SelectSingleNode("/d:lockinfo/d:lockscope", xmlnsmgr) == null)
                {
                    throw new EkDavProtocolException(400, "Bad Request");
                }

                string depth = DepthHeader();
                if (depth != null && depth != "0" && depth.ToLowerInvariant() != "infinity")
                {
                    throw new EkDavProtocolException(400, "Bad Request");
                }

                XmlNode owner = body.SelectSingleNode("/d:lockinfo/d:owner", xmlnsmgr);

                lockInfo.Token = Guid.NewGuid().ToString();
                lockInfo.Shared = body.SelectSingleNode("/d:lockinfo/d:lockscope/d:shared", xmlnsmgr) != null;
                lockInfo.Deep = depth != "0";
                lockInfo.Owner = owner == null ? null : owner.InnerText.Trim();

                if (item == null)
                {
                    IEkFolderLock folder = GetFolderPathItem(ParentPath(path)) as IEkFolderLock;
                    if (folder == null)
                    {
                        throw new EkDavProtocolException(409, "Conflict");
                    }
                    result = folder.CreateLockNull(ItemName(path), ref lockInfo);
                }
                else
                {
                    result = LockItem(item).Lock(ref lockInfo);
                }
            }

            if (result == null || !result.IsSuccess)
            {
                WriteStatus(result);
                return;
            }

            if (body != null)
            {
                response.AddHeader("Lock-Token", "<" + lockTokenScheme + lockInfo.Token + ">");
            }

            CreateXmlWriter("prop");
            xmlWriter.WriteStartElement("lockdiscovery", davHeader);
            WriteLockInfo(xmlWriter, lockInfo);
            xmlWriter.WriteEndElement();
            WriteResponseEndElement(result.Code, result.Description);
        }

        private static IEkLock LockItem(IEkFolderPathItem item)
        {
            IEkLock lockItem = item as IEkLock;
            if (lockItem == null)
            {
                throw new EkDavProtocolException(405, "Method Not Allowed");
            }
            return lockItem;
        }

        /// <summary>
        /// The first choice of the Timeout header in seconds: "Second-600" gives 600; "Infinite",
        /// no header or one not understood give 0, a lock that does not time out.
        /// </summary>
        private long TimeoutHeader()
        {
            string timeout = request.Headers["Timeout"];
            if (timeout == null)
            {
                return 0;
            }

            string first = timeout.Split(',')[0].Trim();
            long seconds;
            if (first.StartsWith("Second-", StringComparison.OrdinalIgnoreCase) &&
                long.TryParse(first.Substring("Second-".Length), NumberStyles.None, CultureInfo.InvariantCulture, out seconds))
            {
                return seconds;
            }

            return 0;
        }
    }
}

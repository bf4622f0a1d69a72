using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Web;
using System.Xml;
using Jallavik.ASM.EkDavProtocol.Response;
using Jallavik.ASM.EkDavProtocol.Server;

namespace Jallavik.ASM.EkDavProtocol
{
    /// <summary>
    /// Base of the method handlers: what every WebDAV method needs to find the item a request
    /// names, read the request's headers and XML body, and answer with a status or an XML body.
    /// </summary>
    internal abstract class EkDav
    {
        protected const string davHeader = "DAV:";
        protected const string lockTokenScheme = "opaquelocktoken:";

        protected EkBaseDavCore core;
        protected EkBaseDavRequest request;
        protected IEkDavResponse response;
        protected XmlWriter xmlWriter;

        private MemoryStream xmlBuffer;
        private IEkFolderPathItem requestItem;

        protected EkDav(EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response)
        {
            this.core = core;
            this.request = request;
            this.response = response;
            // Items find their parent and the client's lock tokens through the core that is
            // serving the request on this thread.
            EkFolderPathItem.CurrentCore = core;
        }

        public abstract void HandleRequest();

        protected string DepthHeader()
        {
            string depth = request.Headers["Depth"];
            return depth == null ? null : depth.Trim();
        }

        /// <summary>
        /// The request's path below the application, unescaped, e.g. "/ekdavroot/Docs/a b.txt"
        /// for "/site/ekdavroot/Docs/a%20b.txt" in the application "/site".
        /// </summary>
        protected string UrlFragment()
        {
            return PathFromUri(request.Url);
        }

        protected string PathFromUri(Uri uri)
        {
            string path = Uri.UnescapeDataString(uri.AbsolutePath);
            string appPath = (request.ApplicationPath ?? "").TrimEnd('/');

            if (appPath.Length > 0 &&
                path.StartsWith(appPath, StringComparison.OrdinalIgnoreCase) &&
                (path.Length == appPath.Length || path[appPath.Length] == '/'))
            {
                path = path.Substring(appPath.Length);
            }

            return path.Length == 0 ? "/" : path;
        }

        /// <summary>
        /// The folder path that holds the item at path: "/Docs/" for "/Docs/a.txt" and for
        /// "/Docs/Sub/".
        /// </summary>
        protected static string ParentPath(string path)
        {
            string trimmed = path.TrimEnd('/');
            int last = trimmed.LastIndexOf('/');
            return last < 0 ? "/" : trimmed.Substring(0, last + 1);
        }

        /// <summary>
        /// The last segment of path: "a.txt" for "/Docs/a.txt", "Sub" for "/Docs/Sub/".
        /// </summary>
        protected static string ItemName(string path)
        {
            string trimmed = path.TrimEnd('/');
            return trimmed.Substring(trimmed.LastIndexOf('/') + 1);
        }

        protected IEkFolderPathItem GetFolderPathItem(string path)
        {
            IEkFolderPathItem item = core.GetFolderPathItem(path, request.UserId, request.LoginId,
                request.ContentLanguage, request.TaxonomyId, request.ContentId);

            if (path == UrlFragment())
            {
                requestItem = item;
            }

            return item;
        }

        protected void CheckFolderPathItem(IEkFolderPathItem item)
        {
            if (item == null)
            {
                throw new EkDavProtocolException(404, "Not Found");
            }
        }

        /// <summary>
        /// The item's absolute URI, unescaped: the request URI for the item the request names,
        /// the request URI's folder plus the item's name for the items listed in it.
        /// </summary>
        protected string CompleteUri(IEkFolderPathItem item)
        {
            string uri = request.Url.GetLeftPart(UriPartial.Authority) + Uri.UnescapeDataString(request.Url.AbsolutePath);

            if (item != requestItem)
            {
                if (!uri.EndsWith("/"))
                {
                    uri += "/";
                }
                uri += item.Name;
            }

            if (item is IEkDavFolder && !uri.EndsWith("/"))
            {
                uri += "/";
            }

            return uri;
        }

        /// <summary>
        /// The Destination header of COPY and MOVE as a path below the application. A missing or
        /// malformed header is a bad request; another server is a bad gateway.
        /// </summary>
        protected string DestinationPath()
        {
            string destination = request.Headers["Destination"];
            Uri destUri;

            if (string.IsNullOrEmpty(destination) || !Uri.TryCreate(request.Url, destination, out destUri))
            {
                throw new EkDavProtocolException(400, "Bad Request");
            }

            if (!string.Equals(destUri.Authority, request.Url.Authority, StringComparison.OrdinalIgnoreCase))
            {
                throw new EkDavProtocolException(502, "Bad Gateway");
            }

            return PathFromUri(destUri);
        }

        /// <summary>
        /// Overwrite: T, the default, lets COPY and MOVE replace an existing destination.
        /// </summary>
        protected bool OverwriteHeader()
        {
            string overwrite = request.Headers["Overwrite"];
            return overwrite == null || !overwrite.Trim().Equals("F", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Reads the request's XML body, or null when there is none. Resolvers are cleared and
        /// DTDs ignored so the client's XML cannot pull in external entities or files.
        /// </summary>
        protected XmlDocument ReadXmlBody()
        {
            Stream input = core.FilterStreamInput;
            if (input.CanSeek ? input.Length == 0 : request.ContentLength <= 0)
            {
                return null;
            }

            XmlDocument document = new XmlDocument();
            document.XmlResolver = null;
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.XmlResolver = null;
            settings.DtdProcessing = DtdProcessing.Ignore;

            try
            {
                using (StreamReader sr = new StreamReader(input, request.ContentEncoding ?? Encoding.UTF8))
                using (XmlReader reader = XmlReader.Create(sr, settings))
                {
                    document.Load(reader);
                }
            }
            catch
            {
                throw new EkDavProtocolException(400, "Bad Request");
            }

            return document;
        }

        protected static XmlNamespaceManager DavNamespace(XmlDocument document)
        {
            XmlNamespaceManager xmlnsmgr = new XmlNamespaceManager(document.NameTable);
            xmlnsmgr.AddNamespace("d", davHeader);
            return xmlnsmgr;
        }

        /// <summary>
        /// Answers with what an item returned: its status, or a multistatus body when it holds
        /// the results of several items. No answer at all means the user could not be identified.
        /// </summary>
        protected void WriteStatus(EkDAVResponse davResponse)
        {
            if (davResponse == null)
            {
                throw new EkDavProtocolException(401, "Access Denied");
            }

            MultistatusResponse multistatus = davResponse as MultistatusResponse;
            if (multistatus != null)
            {
                CreateXmlWriter();
                foreach (EkMethodResponse methodResponse in multistatus.Responses)
                {
                    xmlWriter.WriteStartElement("response", davHeader);
                    xmlWriter.WriteElementString("href", davHeader, HttpUtility.UrlPathEncode(methodResponse.ItemPath));
                    WriteStatus(methodResponse.Response.Code, methodResponse.Response.Description);
                    xmlWriter.WriteEndElement();
                }
                WriteResponseEndElement();
                return;
            }

            response.StatusCode = davResponse.Code;
            response.StatusDescription = davResponse.Description;
        }

        protected void WriteStatus(int code, string description)
        {
            xmlWriter.WriteElementString("status", davHeader,
                "HTTP/1.1 " + code.ToString(CultureInfo.InvariantCulture) + " " + description);
        }

        /// <summary>
        /// Writes one lock as a DAV:activelock element.
        /// </summary>
        protected void WriteLockInfo(XmlWriter writer, EkLockInfo lockInfo)
        {
            writer.WriteStartElement("activelock", davHeader);

            writer.WriteStartElement("locktype", davHeader);
            writer.WriteElementString("write", davHeader, "");
            writer.WriteEndElement();

            writer.WriteStartElement("lockscope", davHeader);
            writer.WriteElementString(lockInfo.Shared ? "shared" : "exclusive", davHeader, "");
            writer.WriteEndElement();

            writer.WriteElementString("depth", davHeader, lockInfo.Deep ? "infinity" : "0");

            if (!string.IsNullOrEmpty(lockInfo.Owner))
            {
                writer.WriteElementString("owner", davHeader, lockInfo.Owner);
            }

            writer.WriteElementString("timeout", davHeader,
                lockInfo.Timeout > 0 ? "Second-" + lockInfo.Timeout.ToString(CultureInfo.InvariantCulture) : "Infinite");

            writer.WriteStartElement("locktoken", davHeader);
            writer.WriteElementString("href", davHeader, lockTokenScheme + lockInfo.Token);
            writer.WriteEndElement();

            writer.WriteEndElement();
        }

        protected void CreateXmlWriter()
        {
            CreateXmlWriter("multistatus");
        }

        /// <summary>
        /// Starts an XML answer whose root is the DAV element rootName.
        /// </summary>
        protected void CreateXmlWriter(string rootName)
        {
            xmlBuffer = new MemoryStream();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Encoding = new UTF8Encoding(false);
            xmlWriter = XmlWriter.Create(xmlBuffer, settings);
            xmlWriter.WriteStartDocument();
            xmlWriter.WriteStartElement("D", rootName, davHeader);
        }

        protected void WriteResponseEndElement()
        {
            WriteResponseEndElement(207, "Multi-Status");
        }

        /// <summary>
        /// Closes the XML answer and sends it with the given status.
        /// </summary>
        protected void WriteResponseEndElement(int code, string description)
        {
            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndDocument();
            xmlWriter.Flush();

            response.StatusCode = code;
            response.StatusDescription = description;
            response.ContentType = "text/xml; charset=\"utf-8\"";
            response.ContentEncoding = Encoding.UTF8;

            byte[] bytes = xmlBuffer.ToArray();
            core.FilterStreamOutput.writeResponse(bytes, 0, bytes.Length, true);
        }
    }
}

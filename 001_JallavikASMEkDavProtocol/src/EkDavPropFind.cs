/*
 * Answers a WebDAV PROPFIND by checking the Depth and Content-Length headers, reading the optional
 * XML body, and writing a multistatus reply with one response element per item. The body picks one
 * of three modes. An allprop body or an empty body selects every built-in property plus the item's
 * own. A propname body selects property names with empty values. Any other body lists the wanted
 * properties, which are split into found (200) and not found (404) groups. The mode flags and the
 * parsed document are set in WriteResponse before any response element is written, and
 * WriteDavResponse reads them for each item.
 */
using System;
using System.IO;
using System.Globalization;
using System.Collections;
using System.Xml;
using Jallavik.ASM.EkDavProtocol.Server;
using Jallavik.ASM.EkDavProtocol.Response;
using System.Web;

namespace Jallavik.ASM.EkDavProtocol
{
  /// <summary>
  /// Handles a WebDAV PROPFIND request.
  /// </summary>
  internal class EkDavPropFind : EkDav
  {
     /// <summary>
     /// Parsed request body and its namespace manager, set only when the body is non-empty; the
     /// named-property branch of WriteDavResponse depends on both.
     /// </summary>
     private XmlDocument xmlDocument;
     private XmlNamespaceManager xmlnsmgr;
     /// <summary>
     /// At most one of these flags ends up true; when both stay false, WriteDavResponse echoes only
     /// the properties named in the body.
     /// </summary>
     private bool writeMessageInfo;
     private bool writeBlankProps;

     public EkDavPropFind(
          EkBaseDavCore core, EkBaseDavRequest request, IEkDavResponse response) : 
               base(core, request, response)
     {
          writeMessageInfo = false;
          writeBlankProps = false;
     }

     /// <summary>
     /// Checks the request shape, resolves the URL to an item and writes the reply; any failure
     /// surfaces as an EkDavProtocolException carrying an HTTP code.
     /// </summary>
     public override void HandleRequest()
     {
          // Accepts Depth "0", "1", "infinity" in any case, or no Depth header; anything else is
          // 400. An absent or infinity depth passes here but is rejected later in WriteResponse
          // with 501.
          if(DepthHeader() != "0" 
               && DepthHeader() != "1" 
               && DepthHeader() != null 
               && DepthHeader().ToLowerInvariant() != "infinity")
          {
                throw new EkDavProtocolException(400, "BadRequest");
          } 

          // The Content-Length header must be present even when the body is empty; without it the
          // request is rejected with 400.
          if(request.Headers["Content-Length"] == null)
          {
                throw new EkDavProtocolException(400, "BadRequest");
          }

          IEkFolderPathItem folderPathItem = GetFolderPathItem(UrlFragment());

          CheckFolderPathItem(folderPathItem);

          WriteResponse(folderPathItem);
     }

    /// <summary>
    /// Write out IEkLock information for proper clients (Such as an XP compatible sense).
    /// </summary>
    /// <param name="hierItem">The lockable object.</param>
    private void WriteLockDiscovery(IEkFolderPathItem hierItem)
    {
      // Items that cannot be locked still get an empty lockdiscovery element; lockable items get
      // one entry per active lock.
      IEkLock ekLockRow = hierItem as IEkLock;

      xmlWriter.WriteStartElement("lockdiscovery", davHeader);
      if (ekLockRow != null)
      {
        foreach (EkLockInfo lockInfo in ekLockRow.ActiveLocks)
        {
          WriteLockInfo(xmlWriter, lockInfo);
        }
      }

      xmlWriter.WriteEndElement();

    }

    private void WriteSupportedLock(IEkFolderPathItem hierItem)
     {
      xmlWriter.WriteStartElement("supportedlock", davHeader);
      // Lockable items advertise two lock entries, exclusive write and shared write; other items
      // get an empty supportedlock element.
      if (hierItem is IEkLock)
      {
        xmlWriter.WriteStartElement("lockentry", davHeader);
        xmlWriter.WriteStartElement("lockscope", davHeader);
        xmlWriter.WriteElementString("exclusive", davHeader, "");
        xmlWriter.WriteEndElement();
        xmlWriter.WriteStartElement("locktype", davHeader);
        xmlWriter.WriteElementString("write", davHeader, "");
        xmlWriter.WriteEndElement();
        xmlWriter.WriteEndElement();

        xmlWriter.WriteStartElement("lockentry", davHeader);
        xmlWriter.WriteStartElement("lockscope", davHeader);
        xmlWriter.WriteElementString("shared", davHeader, "");
        xmlWriter.WriteEndElement();
        xmlWriter.WriteStartElement("locktype", davHeader);
        xmlWriter.WriteElementString("write", davHeader, "");
        xmlWriter.WriteEndElement();
        xmlWriter.WriteEndElement();

      }
      xmlWriter.WriteEndElement();
     }

     private void WriteContentLength(IEkFolderPathItem hierItem)
     {
          // Only resources have a length; folders and other items get an empty getcontentlength
          // element.
          IEkResource ekResourceRow = hierItem as IEkResource;
          
          xmlWriter.WriteStartElement("getcontentlength", davHeader);
          if(ekResourceRow != null)
          {
               xmlWriter.WriteString(ekResourceRow.ContentLength.ToString());
          }
          xmlWriter.WriteEndElement();
     }

     private void WriteDisplayName(IEkFolderPathItem hierItem)
     {
          xmlWriter.WriteElementString("displayname", davHeader, hierItem.Name);
     }

     private void WriteContentType(IEkFolderPathItem hierItem)
     {
          IEkResource ekResourceRow;

          ekResourceRow = hierItem as IEkResource;
          string contentType;

          // Non-resource items report an empty content type rather than omitting the element.
          if(ekResourceRow != null)
          {
               contentType = ekResourceRow.ContentType;
          }
          else
          {
               contentType = "";
          }

          xmlWriter.WriteElementString("getcontenttype", davHeader,contentType);
     }

     private void WriteResourceType(IEkFolderPathItem resourceType)
     {
          // Folders get a nested collection element, and everything else gets an empty
          // resourcetype, which is how clients tell folders from files.
          xmlWriter.WriteStartElement("resourcetype", davHeader);
          // Determines if the hierarchy item is a folder or not.
          if(resourceType is IEkDavFolder)
          {
               xmlWriter.WriteElementString("collection", davHeader, "");
          }
          xmlWriter.WriteEndElement();
     }

     private void WriteCreationDate(IEkFolderPathItem hierItem)
     {
          xmlWriter.WriteStartElement("creationdate", davHeader);
          // The quoted literals keep the separators fixed whatever the current culture; the
          // trailing 'Z' is written as text, and the time value is not converted.
          xmlWriter.WriteString(hierItem.Created.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss'Z'"));
          xmlWriter.WriteEndElement();
     }


     private void WriteCultureInfo(IEkFolderPathItem hierItem)
     {
          // The en-US format info is passed so that day and month names in the RFC 1123
          // getlastmodified value are English on any server culture.
          CultureInfo ci = new CultureInfo("en-US", false);
          DateTimeFormatInfo dfi = ci.DateTimeFormat;

          xmlWriter.WriteStartElement("getlastmodified", davHeader);
          xmlWriter.WriteString(hierItem.Modified.ToString(dfi.RFC1123Pattern, dfi));
          xmlWriter.WriteEndElement();
     }

    /// <summary>
    /// Writes <D:response> </D:response> element -- this element contains all the information about an item in the folder.
    /// </summary>
    /// <param name="hierItem">The item.</param>
    private void WriteDavResponse(IEkFolderPathItem hierItem)
    {
      // Each item yields one response element. Its href is the complete URI with '%' turned into
      // "%25" before path-encoding and '&' turned into "%26" afterward, so "a%b&c" comes out as
      // "a%25b%26c".
      xmlWriter.WriteStartElement("response", davHeader);

      // The href is the item's own complete uri, url encoded.
      xmlWriter.WriteElementString("href", davHeader, HttpUtility.UrlPathEncode(CompleteUri(hierItem).Replace("%", HttpUtility.UrlEncode("%"))).Replace("&", HttpUtility.UrlEncode("&")));


      xmlWriter.WriteStartElement("propstat", davHeader);
      xmlWriter.WriteElementString("status", davHeader, "HTTP/1.1 200 OK");
      xmlWriter.WriteStartElement("prop", davHeader);

      // Both the allprop and propname branches close prop and propstat themselves, so every branch
      // leaves the writer at the same nesting before the response element is closed.
      if(writeMessageInfo)
      {

          // Write out all information on the item.

        WriteContentLength(hierItem);
        WriteContentType(hierItem);
        WriteDisplayName(hierItem);
        WriteResourceType(hierItem);
        WriteCreationDate(hierItem);
        WriteCultureInfo(hierItem);
        WriteSupportedLock(hierItem);

        // The item fills this array through the ref parameter with its own extra properties; a
        // failed result writes a status, yet any returned properties are still written.
        Property[] properties = null;

        EkDAVResponse resp = hierItem.GetProperties(ref properties);

        if(!resp.IsSuccess)
        {
            WriteStatus(resp.Code, resp.Description);
        }               

        if(properties != null)
        {
            foreach(Property property in properties)
            {
                xmlWriter.WriteElementString(property.Name, property.Namespace, property.Value);
            }               
        }

        xmlWriter.WriteEndElement(); // </prop>
        xmlWriter.WriteEndElement(); // </propstat>
      }
      else if(writeBlankProps)
      {

          // Just write out blank properties.

          xmlWriter.WriteElementString("getcontentlength", davHeader, "");
          xmlWriter.WriteElementString("getcontenttype", davHeader, "");
          xmlWriter.WriteElementString("displayname", davHeader, "");
          xmlWriter.WriteElementString("resourcetype", davHeader, "");
          xmlWriter.WriteElementString("creationdate", davHeader, "");
          xmlWriter.WriteElementString("getlastmodified", davHeader, "");
          xmlWriter.WriteElementString("supportedlock", davHeader, "");

          // The same call is used here only to learn the item's own property names; their values
          // are discarded and each name is written empty.
          Property[] properties = null;

          EkDAVResponse resp = hierItem.GetProperties(ref properties);

          if(!resp.IsSuccess)
          {
              WriteStatus(resp.Code, resp.Description);
          }               

          if(properties != null)
          {
              foreach(Property property in properties)
              {
                  xmlWriter.WriteElementString(property.Name, property.Namespace, "");
              }               
          }

          xmlWriter.WriteEndElement(); // </prop>
          xmlWriter.WriteEndElement(); // </propstat>

      }
      else
      {
        // Each child of d:prop is one requested property. Recognised DAV names are written
        // directly, and every other name, including names in other namespaces, is collected with a
        // null Value for the item to fill in.
        XmlNode node = xmlDocument.SelectSingleNode("/d:propfind/d:prop", xmlnsmgr);

        Property prop;
        ArrayList propList = new ArrayList();

        foreach(XmlNode childNode in node.ChildNodes)
        {
            if(childNode.NamespaceURI == davHeader)
            {
                switch(childNode.LocalName)
                {
                    case "creationdate":
                          WriteCreationDate(hierItem);
                          break;
                    case "displayname":
                          WriteDisplayName(hierItem);
                          break;
                    case "getcontentlength":
                          WriteContentLength(hierItem);
                          break;
                    case "getcontenttype":
                          WriteContentType(hierItem);
                          break;
                    case "getlastmodified":
                          WriteCultureInfo(hierItem);
                          break;
                    case "resourcetype":
                          WriteResourceType(hierItem);
                          break;
                    case "supportedlock":
                          WriteSupportedLock(hierItem);
                          break;
                    case "lockdiscovery":
                          WriteLockDiscovery(hierItem);
                          break;
                    default:
                          // value to write out is null since we don't know what to write data 
                          prop = new Property();
                          prop.Name      = childNode.LocalName;
                          prop.Namespace = childNode.NamespaceURI;
                          prop.Value     = null;
                          propList.Add(prop);
                          break;
                }
            } 
            else
            {
                // value to write out is null since we don't know what to write data 
                prop = new Property();
                prop.Name      = childNode.LocalName;
                prop.Namespace = childNode.NamespaceURI;
                prop.Value     = null;
                propList.Add(prop);
            }
        }

        // ToArray with the element type yields a typed Property array, which GetProperties can
        // receive by reference.
        Property[] arrayProps = (Property[])propList.ToArray(typeof(Property));

        // The item sets Value on the properties it knows; a null Value afterwards marks a property
        // as not found.
        EkDAVResponse ekResp = hierItem.GetProperties(ref arrayProps);

        if(!ekResp.IsSuccess)
        {
            WriteStatus(ekResp.Code, ekResp.Description);
        }               

        // Found properties go in the 200 propstat. For example, a request for displayname and
        // x:author where the item leaves author unset puts displayname here and author in the 404
        // block below.
        foreach(Property property in arrayProps)
        {
            if(property.Value != null)
            {
                xmlWriter.WriteElementString(property.Name, property.Namespace, property.Value);
            }
        }

        xmlWriter.WriteEndElement(); // </prop>
        xmlWriter.WriteEndElement(); // </propstat>

        // This second propstat is always written, even when every requested property was found and
        // the 404 prop element ends up empty.
        xmlWriter.WriteStartElement("propstat", davHeader);
        xmlWriter.WriteElementString("status", davHeader, "HTTP/1.1 404 Not Found");

        // Now for the properties that we don't know, output the property's name and namespace ONLY.
        xmlWriter.WriteStartElement("prop", davHeader);
        foreach(Property property in arrayProps)
        {
            if(property.Value == null)
            {
              xmlWriter.WriteElementString(property.Name, property.Namespace, "");
            }
        }

        xmlWriter.WriteEndElement(); // </prop>
        xmlWriter.WriteEndElement(); // </propstat>
      }

      xmlWriter.WriteEndElement(); // </response>
     }

     /// <summary>
     /// Writes the xml code for the propfind
     /// </summary>
     /// <param name="hierItem">Group info the PropFind is writing out</param>
    public void WriteResponse(IEkFolderPathItem hierItem)
    {
        bool exists;
        // For a seekable stream, emptiness is judged by its length; otherwise only a stream equal
        // to Stream.Null counts as empty. The body itself is then read from
        // core.FilterStreamInput, not from request.InputStream.
        if (request.InputStream.CanSeek)
          exists = (request.InputStream.Length > 0);
        else
          exists = (request.InputStream != Stream.Null);

        if (exists)
        {
        // I need to get the PROPFIND stream if there is content in the stream.
        try
        {
            xmlDocument = new XmlDocument();
            // Both resolvers are null and DTD handling is configured, so loading the body never
            // fetches external resources. Any load failure, such as malformed XML, becomes a 400.
            xmlDocument.XmlResolver = null;
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.XmlResolver = null;
            settings.DtdProcessing = DtdProcessing.Ignore;
            settings.ProhibitDtd = true;
            using (StreamReader sr = new StreamReader(core.FilterStreamInput, request.ContentEncoding))
            using (XmlReader reader = XmlReader.Create(sr, settings))
            {
                xmlDocument.Load(reader);
            }
        }
          catch
        {
             throw new EkDavProtocolException(400, "Bad Request");
        }

        xmlnsmgr = new XmlNamespaceManager(xmlDocument.NameTable);
        xmlnsmgr.AddNamespace("d", davHeader);

        // allprop is checked first, so a body containing both allprop and propname is treated as
        // allprop.
        if (xmlDocument.SelectSingleNode("/d:propfind/d:allprop", xmlnsmgr) != null)
        {
             writeMessageInfo = true;
        }
        else if(xmlDocument.SelectSingleNode(@"/d:propfind/d:propname", xmlnsmgr) != null)
        {
                writeBlankProps = true;
        }
        }
        else
        {
        // An empty body is treated like allprop, so every built-in property and the item's own
        // properties are returned.
        writeMessageInfo = true;
        }

        // The depth is checked only after the body is parsed, so a malformed body with Depth
        // infinity yields 400 rather than 501.
        if(DepthHeader() != "0" && DepthHeader() != "1")
        {
           throw new EkDavProtocolException(501, "Not Implemented");
        }

        // Every Write method uses xmlWriter, so it must be created here before the first response
        // element; WriteResponseEndElement closes the document after the last one.
        CreateXmlWriter();

          if(DepthHeader() == "0")
          {
             WriteDavResponse(hierItem);
          }
          else if(DepthHeader() == "1")
          {
             // Depth 1 lists the item itself, then its direct children (a folder's Children
             // holds no entry for the folder).
             WriteDavResponse(hierItem);
             IEkDavFolder childrenOfHier = hierItem as IEkDavFolder;
             // A non-folder item, or a folder whose Children is null, produces only its own
             // response at depth 1.
             if(childrenOfHier != null && childrenOfHier.Children != null)
             {
                foreach(IEkFolderPathItem childHierObj in childrenOfHier.Children)
                {
                    WriteDavResponse(childHierObj);
                }
             }
          }

          WriteResponseEndElement();
    }
  }
}

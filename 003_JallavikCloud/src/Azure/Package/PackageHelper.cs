/*
 * Shared helpers for cloud package builders. They remove old folders, build XML elements and
 * attributes, and patch web and app config documents for a cloud request and site. The Fix methods
 * only edit the XmlDocument they are given; the caller loads it, applies the fixes and saves it.
 * Errors on individual config entries are swallowed, so a malformed entry is left as it was.
 */
namespace Jallavik.Cloud.Azure.Package
{
    using System;
    using System.Collections.Generic;
    using System.Xml;
    using Jallavik.Cloud.Azure.Installer;
    using Jallavik.Cloud.Common;

    public abstract class PackageHelper : HandleProgressChangeEvent
    {
        /// <summary>
        /// Deletes recursively and ignores any exception, so a missing or locked folder does not
        /// stop the caller, though part of the folder may remain.
        /// </summary>
        protected void RemoveOldDirectories(string path)
        {
            try
            {
                System.IO.Directory.Delete(path, true);
            }
            catch
            {
            }
        }

        /// <summary>
        /// A key is generated on every call, but it is appended only when system.web has no
        /// machineKey. The document must contain a system.web element, or the append throws.
        /// </summary>
        protected void FixMachineKey(XmlDocument doc)
        {
            MachineKeyValue mkv = MachineKey.GenerateMachineKey();

            if (doc.SelectSingleNode("//system.web/machineKey") == null)
            {
                doc.SelectSingleNode("//system.web").AppendChild(
                CreateElement(
                    doc,
                    "machineKey",
                    new Dictionary<string, string>()
                        {
                            { "validationKey", mkv.validationKey },
                            { "decryptionKey", mkv.decryptionKey },
                            { "decryption", mkv.decryption },
                            { "validation", mkv.validation }
                        }                
                    )
                );
            }
        }

        /// <summary>
        /// Only the Jallavik.DbConnection entry changes, taking the site's connection string.
        /// Expects a connectionStrings element directly under the root element.
        /// </summary>
        protected void FixConnectionString(XmlDocument doc, SiteInfo site)
        {
            XmlElement root = doc.DocumentElement;

            // Choose the absolute path of the desired branch;

            XmlNode BranchX = root["connectionStrings"];

            string keyName = string.Empty;

            foreach (XmlNode item in BranchX.ChildNodes)
            {
                // Comment nodes have no attributes and are skipped here. Entries missing a name or
                // connectionString attribute throw inside the try, and that exception is
                // swallowed.
                if (item.Attributes != null)
                {
                    try
                    {
                        keyName = item.Attributes.GetNamedItem("name").Value;
                        switch (keyName)
                        {
                            case "Jallavik.DbConnection":
                                item.Attributes.GetNamedItem("connectionString").Value = site.ConnectionString;
                                break;
                            default:
                                break;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }
        /// <summary>
        /// Sets known appSettings keys from the request; a document with no appSettings directly
        /// under the root is left unchanged.
        /// </summary>
        protected void FixAppSettings(XmlDocument doc, CloudServiceRequest csRequest, SiteInfo site)
        {
            XmlElement root = doc.DocumentElement;

            // Choose the absolute path of the desired branch;

            XmlNode BranchX = root["appSettings"];          
            
            if (BranchX != null)
            {
                string keyName = string.Empty;

                foreach (XmlNode item in BranchX.ChildNodes)
                {
                    if (item.Attributes != null)
                    {
                        try
                        {
                            keyName = item.Attributes.GetNamedItem("key").Value;
                            switch (keyName)
                            {
                                case "BlobOrCdnUrl":
                                    if (string.IsNullOrEmpty(item.Attributes.GetNamedItem("value").Value))
                                    {
                                        item.Attributes.GetNamedItem("value").Value = string.IsNullOrEmpty(csRequest.CDNEndpoint) ? "http://" + csRequest.StorageAccountID + ".blob.core.windows.net/" : csRequest.CDNEndpoint;
                                    }
                                    break;
                                case "StorageConnectionString":
                                    // The existing value acts as a format template. For example,
                                    // AccountName={0};AccountKey={1} receives the account ID and
                                    // key. A value without placeholders stays as it is, and a
                                    // stray brace throws a FormatException that is swallowed,
                                    // leaving the value unchanged.
                                    item.Attributes.GetNamedItem("value").Value = string.Format(item.Attributes.GetNamedItem("value").Value, csRequest.StorageAccountID, csRequest.StorageAccountKey);
                                    break;

                                case "WSPath":
                                    item.Attributes.GetNamedItem("value").Value = string.Format("http://{0}/Workarea/ServerControlWS.asmx", csRequest.CloudServiceName + ".cloudapp.net");
                                    break;

                                case "windowsServiceHostAddress":
                                    item.Attributes.GetNamedItem("value").Value = csRequest.CloudServiceName + ".cloudapp.net";
                                    break;

                                case "ek_buildNumber":
                                    item.Attributes.GetNamedItem("value").Value = csRequest.CMSVersion;
                                    break;

                                case "ek_InstallBuild":
                                    // Appends .01 to the request's version string, e.g. v becomes
                                    // v.01.
                                    item.Attributes.GetNamedItem("value").Value = csRequest.CMSVersion + ".01" ;
                                    break;

                                case "ek_cmsversion":
                                    item.Attributes.GetNamedItem("value").Value = "9.10"; 
                                    break;

                                default:
                                    break;
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Merges the site's caching fragment into the document. The fragment is wrapped in an xml
        /// root so several top-level nodes parse, and a parse failure returns with the document
        /// unchanged. Comments are stripped from both documents. The dataCacheClients section
        /// declaration is then added if absent, dataCacheClients under configuration is replaced or
        /// appended, and sessionState under system.web is replaced or appended. The fragment must
        /// contain dataCacheClients and sessionState elements.
        /// </summary>
        protected void FixDataCacheClients(XmlDocument doc, SiteInfo site)
        {
            if (string.IsNullOrEmpty(site.CachingConfiguration))
                return;

            string siteInfoXML = "<xml>" + site.CachingConfiguration + "</xml>";
            XmlDocument sourceXmlDoc = new XmlDocument();
            try
            {
                sourceXmlDoc.LoadXml(siteInfoXML);
            }
            catch (Exception)
            {
                return;
            }
            
            //remove all comments from the source ex: <!--<dataCacheClients>-->

            XmlNodeList comments = sourceXmlDoc.SelectNodes("//comment()");

            foreach (XmlNode comment in comments)
            {
                comment.ParentNode.RemoveChild(comment);
            }

            //get nodes from soure

            XmlNodeList _configSections = sourceXmlDoc.GetElementsByTagName("configSections");
            XmlNode _dataCacheClientSection = null;

            // The break only leaves the inner loop, so when several configSections match, the last
            // match is used.
            foreach (XmlNode n in _configSections)
            {
                foreach (XmlNode node in n.ChildNodes)
                {
                    if (node.Attributes["name"] != null 
                        && node.Attributes["name"].Value == "dataCacheClients")
                    {
                        _dataCacheClientSection = node.CloneNode(true);
                        break;
                    }
                }
            }

            XmlNode _dataCacheClients = sourceXmlDoc.GetElementsByTagName("dataCacheClients")[0].CloneNode(true);
            XmlNode _sessionState = sourceXmlDoc.GetElementsByTagName("sessionState")[0].CloneNode(true);

            //remove all comments from the Dest ex: <!--<dataCacheClients>-->

            comments = doc.SelectNodes("//comment()");

            foreach (XmlNode comment in comments)
            {
                comment.ParentNode.RemoveChild(comment);
            }
            
            // Every comment in the target web.config has been removed above, not only those near
            // the caching sections.
            _configSections = doc.GetElementsByTagName("configSections");
            
            bool _sectionAdded = false;

            // When the declaration already exists, it is not appended again, which avoids a
            // duplicate section entry.
            foreach(XmlNode node in _configSections)
            {
                foreach (XmlNode _nodecs in node.ChildNodes)
                { 
                    if(_nodecs.Attributes["name"].Value == "dataCacheClients")
                        _sectionAdded = true;
                }
            }

            XmlNode _section = null;

            if (!_sectionAdded)
            {
                _section = doc.ImportNode(_dataCacheClientSection, true);
                doc.GetElementsByTagName("configSections")[0].AppendChild(_section);
            }
            
            _section = doc.ImportNode(_dataCacheClients, true);
            // The XPath matches dataCacheClients only as a direct child of configuration.
            XmlNode _existingClients = doc.SelectSingleNode("//configuration/dataCacheClients");
            if (_existingClients != null)
                _existingClients.ParentNode.ReplaceChild(_section, _existingClients);
            else
                doc.SelectSingleNode("//configuration").AppendChild(_section);

            _section = doc.ImportNode(_sessionState, true);
            XmlNode _existingSession = doc.SelectSingleNode("//system.web/sessionState");
            if (_existingSession != null)
                doc.SelectSingleNode("//system.web").ReplaceChild(_section, _existingSession);
            else
                doc.SelectSingleNode("//system.web").AppendChild(_section);
            
            sourceXmlDoc = null;
        }

        /// <summary>
        /// Returns a detached element whose attributes follow the dictionary's enumeration order;
        /// the caller must append it.
        /// </summary>
        protected XmlNode CreateElement(XmlDocument doc, string elementName, Dictionary<string, string> attributes)
        {
            XmlNode _ele = doc.CreateElement(elementName);

            XmlAttribute _attrib;

            foreach (KeyValuePair<string, string> item in attributes)
            {
                _attrib = doc.CreateAttribute(item.Key);
                _attrib.Value = item.Value;
                _ele.Attributes.Append(_attrib);
            }

            return _ele;
        }

        /// <summary>
        /// Uses ApplicationPhysicalPath when it is set. Otherwise it trims trailing slashes from
        /// localSitePath and adds /azuredeploy/, e.g. C:/site/ becomes C:/site/azuredeploy/.
        /// </summary>
        protected string GetCustomUploadPath(string localSitePath)
        {
            string path = PathInfo.ApplicationPhysicalPath;
            if (string.IsNullOrEmpty(path))
                path = localSitePath.TrimEnd(char.Parse(@"/")) + @"/azuredeploy/";

            return path;
        }

        protected XmlAttribute CreateAttribute(XmlDocument doc, string attribName, string attribValue)
        {
            XmlAttribute _attrib = doc.CreateAttribute(attribName);
            _attrib.Value = attribValue;
            return _attrib;
        }

        /// <summary>
        /// Adds the http InternalEndpoint IISConfigEndpoint to the first Endpoints element;
        /// CopyConfigFiles calls it after emptying that element, so it comes before the input
        /// endpoints.
        /// </summary>
        protected void AddInternalEndpoint(XmlDocument doc)
        {
            doc.GetElementsByTagName("Endpoints")[0].AppendChild
                (CreateElement
                (
                doc,
                "InternalEndpoint",
                new Dictionary<string, string> 
                        { 
                            { "name", "IISConfigEndpoint" }, { "protocol", "http" }
                        }
                )
            );
        }
    }
}

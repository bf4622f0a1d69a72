/*
 * Builds a cloud service package for one website. It lays out a local folder tree per subscription
 * and service, fills in the service definition and cloud configuration from templates, stages the
 * web and worker role files, and runs cspack through a generated batch file. The constructor
 * computes every path from the request and prepares the folders. BuildPackage calls
 * CopyConfigFiles first, so the definition and configuration exist before packing. Files are
 * copied in batches handed to WorkParallelizer, and later steps edit or delete what those batches
 * copied.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using Jallavik.Cloud.Azure.Installer;
using Jallavik.WindowsServices.Common;
using System.Xml;
using Jallavik.FileSync.Common;
using System.Threading;
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Azure.Package
{
    public class SingleSitePackage : PackageHelper, ICloudAppPackage
    {
        private SiteInfo _webSite = null;
        private CloudServiceRequest _serviceRequest = null;
        /// <summary>
        /// Unlike the other path fields, this one has no trailing backslash, so a backslash is
        /// added before the .csdef file name.
        /// </summary>
        private string _serviceDefPath = string.Empty;
        private string _packageFullPath = string.Empty;
        private string _webRolePath = string.Empty;
        private string _customFilePath = string.Empty;
        private string _workerRolePath = string.Empty;
        private string _packageLocation = string.Empty;

        /// <summary>
        /// Only the first website in the request is used. With LocalDeploymentRootDirectory
        /// D:\deploy\, subscription S and service svc, the package is
        /// D:\deploy\S\svc\package\svc.cspkg, the web role is D:\deploy\S\svc\svc_web\ and the
        /// worker role is D:\deploy\S\svc\svc_worker\. The root is joined without a separator, so
        /// it must end in a backslash.
        /// </summary>
        public SingleSitePackage(CloudServiceRequest serviceRequest)
        {
            Events = new EventHandlerList();
            _serviceRequest = serviceRequest;
            _webSite = serviceRequest.WebSites[0];
            _packageLocation = serviceRequest.LocalDeploymentRootDirectory + serviceRequest.SubscriptionID + "\\" + serviceRequest.CloudServiceName + "\\package\\";
            _customFilePath = GetCustomUploadPath(_webSite.LocalSitePath) + serviceRequest.SubscriptionID + "\\" + serviceRequest.CloudServiceName + "\\" + serviceRequest.CloudServiceName + "\\";
            _webRolePath = serviceRequest.LocalDeploymentRootDirectory + serviceRequest.SubscriptionID + "\\" + serviceRequest.CloudServiceName + "\\" + serviceRequest.CloudServiceName + "_web\\";
            _serviceDefPath = serviceRequest.LocalDeploymentRootDirectory + serviceRequest.SubscriptionID + "\\" + serviceRequest.CloudServiceName;
            _packageFullPath = _packageLocation + serviceRequest.CloudServiceName + ".cspkg";
            _workerRolePath = serviceRequest.LocalDeploymentRootDirectory + serviceRequest.SubscriptionID + "\\" + serviceRequest.CloudServiceName + "\\" + serviceRequest.CloudServiceName + "_worker\\";

            RemoveOldDirectories(serviceRequest.LocalDeploymentRootDirectory + serviceRequest.SubscriptionID + "\\" + serviceRequest.CloudServiceName);
            FileHelper.ValidateDirectoryPath(_packageLocation);
            FileHelper.ValidateDirectoryPath(_workerRolePath);
            FileHelper.ValidateDirectoryPath(_webRolePath);

        }

        /// <summary>
        /// Writes ServiceDefinition.csdef into the service folder and
        /// ServiceConfiguration.Cloud.cscfg into the package folder. Each is copied over any
        /// existing file from the AzureConfig templates and then edited in place. Elements are
        /// found by tag name and only the first match is edited, except Role, where the first is
        /// taken as the web role and the second as the worker role.
        /// </summary>
        private void CopyConfigFiles()
        {
            string csdefFilePath = _serviceDefPath + "\\ServiceDefinition.csdef";

            // Copy and Update Service Definition File
            File.Copy(PathInfo.AzureConfig + "ServiceDefinition.csdef", csdefFilePath, true);
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.Load(csdefFilePath);
            // Role names are the service name plus _web and _worker; the .cscfg below sets the
            // same names, and the two files must agree.
            xmlDoc.GetElementsByTagName("ServiceDefinition")[0].Attributes["name"].Value = _serviceRequest.CloudServiceName;
            xmlDoc.GetElementsByTagName("WebRole")[0].Attributes["name"].Value = _serviceRequest.CloudServiceName + "_web";
            xmlDoc.GetElementsByTagName("WebRole")[0].Attributes["vmsize"].Value = _serviceRequest.WebVMSize;
            xmlDoc.GetElementsByTagName("WorkerRole")[0].Attributes["name"].Value = _serviceRequest.CloudServiceName + "_worker";
            xmlDoc.GetElementsByTagName("WorkerRole")[0].Attributes["vmsize"].Value = _serviceRequest.WorkerVMSize;
            xmlDoc.GetElementsByTagName("Site")[0].Attributes["name"].Value = _serviceRequest.CloudServiceName + "_web";
            // The template Site, endpoints and certificate are cloned before their containers are
            // emptied, because RemoveAll drops the original nodes; the clones are then used to
            // rebuild each list.
            XmlNode siteNode = xmlDoc.GetElementsByTagName("Site")[0].CloneNode(true);
            XmlNode inputEndpoint = xmlDoc.GetElementsByTagName("InputEndpoint")[0].CloneNode(true);
            XmlNode internalEndpoint = xmlDoc.GetElementsByTagName("InternalEndpoint")[0].CloneNode(true);
            XmlNode certEndpoint = xmlDoc.GetElementsByTagName("Certificate")[0].CloneNode(true);

            xmlDoc.GetElementsByTagName("Certificates")[0].RemoveAll();
            xmlDoc.GetElementsByTagName("Endpoints")[0].RemoveAll();
            xmlDoc.GetElementsByTagName("Sites")[0].RemoveAll();


            XmlNode cEndpoint = inputEndpoint.CloneNode(true);
            // With port 8080 the name is "JallavikWebEndpoint8080". The site binding below must
            // use this same name.
            cEndpoint.Attributes["name"].Value = "JallavikWebEndpoint" + _webSite.Port;
            cEndpoint.Attributes["port"].Value = _webSite.Port.ToString();

            xmlDoc.GetElementsByTagName("Endpoints")[0].AppendChild(cEndpoint);

            xmlDoc.GetElementsByTagName("Endpoints")[0].AppendChild(internalEndpoint.CloneNode(true));

            // Adding SEccured Endpoints if HTTPS is set
            if (_webSite.IsHttps)
            {
                // Over HTTPS the certificate template is restored and a second input endpoint on
                // port 443 is added. Its certificate attribute is added as SSL443 when the
                // template has none, and it must match the certificate name written into the
                // .cscfg below.
                xmlDoc.GetElementsByTagName("Certificates")[0].AppendChild(certEndpoint.CloneNode(true));

                cEndpoint = inputEndpoint.CloneNode(true);
                cEndpoint.Attributes["name"].Value = "JallavikWebEndpoint443";
                cEndpoint.Attributes["port"].Value = "443";
                cEndpoint.Attributes["protocol"].Value = "https";
                if (cEndpoint.Attributes["certificate"] == null)
                {
                    cEndpoint.Attributes.Append(CreateAttribute(xmlDoc, "certificate", "SSL443"));
                }
                xmlDoc.GetElementsByTagName("Endpoints")[0].AppendChild(cEndpoint);
            }

            // Adding Site Node.
            XmlNode tempNode = siteNode.CloneNode(true);

            // For each child of the cloned Site whose first child is a Binding, the chained
            // assignment sets both that Binding's name and its endpointName to the HTTP endpoint
            // name built above. A hostHeader attribute is added empty if missing and then set, but
            // only when the site has a host header.
            for (int i = 0; i < tempNode.ChildNodes.Count; i++)
            {
                if (tempNode.ChildNodes[i].ChildNodes[0].Name == "Binding")
                {
                    tempNode.ChildNodes[i].ChildNodes[0].Attributes["name"].Value = tempNode.ChildNodes[i].ChildNodes[0].Attributes["endpointName"].Value = "JallavikWebEndpoint" + _webSite.Port;
                    if (!string.IsNullOrEmpty(_webSite.HostHeader))
                    {
                        if (tempNode.ChildNodes[i].ChildNodes[0].Attributes["hostHeader"] == null)
                        {
                            tempNode.ChildNodes[i].ChildNodes[0].Attributes.Append(CreateAttribute(xmlDoc, "hostHeader", ""));
                        }
                        tempNode.ChildNodes[i].ChildNodes[0].Attributes["hostHeader"].Value = _webSite.HostHeader;

                    }
                }
            }

            xmlDoc.GetElementsByTagName("Sites")[0].AppendChild(tempNode);

            // The definition is saved before the configuration file is loaded, and xmlDoc is then
            // reused for the second document.
            xmlDoc.Save(csdefFilePath);
            xmlDoc = null;

            // Copy and Update Service Configuration File
            csdefFilePath = _serviceRequest.LocalDeploymentRootDirectory + _serviceRequest.SubscriptionID + "\\" + _serviceRequest.CloudServiceName + "\\package\\ServiceConfiguration.Cloud.cscfg";

            // The .cscfg goes into the package folder, next to the .cspkg, while the .csdef stays
            // in the service folder.
            File.Copy(PathInfo.AzureConfig + "ServiceConfiguration.Cloud.cscfg", csdefFilePath, true);

            xmlDoc = new XmlDocument();
            xmlDoc.Load(csdefFilePath);
            // The certificate template is cloned before any edits. The template entries are then
            // cleared, so only the entry appended below remains.
            certEndpoint = xmlDoc.GetElementsByTagName("Certificate")[0].CloneNode(true);
            xmlDoc.GetElementsByTagName("Certificates")[0].RemoveAll();

            xmlDoc.GetElementsByTagName("ServiceConfiguration")[0].Attributes["serviceName"].Value = _serviceRequest.CloudServiceName;
            xmlDoc.GetElementsByTagName("Role")[0].Attributes["name"].Value = _serviceRequest.CloudServiceName + "_web";
            xmlDoc.GetElementsByTagName("Role")[1].Attributes["name"].Value = _serviceRequest.CloudServiceName + "_worker";
            // Only the first Instances element gets the requested count.
            xmlDoc.GetElementsByTagName("Instances")[0].Attributes["count"].Value = Convert.ToString(_serviceRequest.InstanceCount);

            // Setting Azure Storage Account details.
            foreach (XmlNode item in xmlDoc.GetElementsByTagName("ConfigurationSettings"))
            {
                if (item != null)
                {
                    foreach (XmlNode xmlItem in item.ChildNodes)
                    {
                        if (xmlItem.Attributes != null)
                        {
                            try
                            {
                                string stringToSearch = xmlItem.Attributes.GetNamedItem("name").Value;
                                switch (stringToSearch)
                                {
                                    case "BlobOrCdnUrl":
                                        if (string.IsNullOrEmpty(xmlItem.Attributes.GetNamedItem("value").Value))
                                        {
                                            XmlNode xn = xmlItem.Attributes.GetNamedItem("value");

                                            xn.Value = string.IsNullOrEmpty(((StorageAccount)_serviceRequest).CDNEndpoint) ? string.Format("http://{0}.blob.core.windows.net/", ((StorageAccount)_serviceRequest).StorageAccountID) : ((StorageAccount)_serviceRequest).CDNEndpoint;
                                        }
                                        break;
                                    case "Microsoft.WindowsAzure.Plugins.Diagnostics.ConnectionString":
                                    case "DataConnectionString":
                                        if (string.IsNullOrEmpty(xmlItem.Attributes.GetNamedItem("value").Value))
                                        {
                                            // Both case labels get the same connection string,
                                            // built from the storage account name and key.
                                            xmlItem.Attributes.GetNamedItem("value").Value = string.Format("DefaultEndpointsProtocol=https;AccountName={0};AccountKey={1}", ((StorageAccount)_serviceRequest).StorageAccountID, ((StorageAccount)_serviceRequest).StorageAccountKey);
                                        }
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

            if (_webSite.IsHttps)
            {
                // The certificate is named SSL443 to match the certificate attribute of the 443
                // endpoint in the .csdef; its thumbprint comes from the website.
                certEndpoint.Attributes["name"].Value = "SSL443";
                certEndpoint.Attributes["thumbprint"].Value = _webSite.SSLCertThumbprint;
                certEndpoint.Attributes["thumbprintAlgorithm"].Value = "sha1";
                xmlDoc.GetElementsByTagName("Certificates")[0].AppendChild(certEndpoint);
            }
            xmlDoc.Save(csdefFilePath);
            xmlDoc = null;
        }

        /// <summary>
        /// Runs the build in a fixed order: configuration files, web role files, web.config edits,
        /// the startup script, create.cmd, worker role files and worker config, and finally cspack.
        /// Each later step reads files that an earlier step wrote.
        /// </summary>
        public void BuildPackage()
        {
            RaiseFormatedMessage("Copying website files(s) started...");
            CopyConfigFiles();

            // The web role folder created by the constructor is deleted with its contents, so
            // nothing from a previous build remains before the copies below.
            Directory.Delete(_webRolePath, true);
            List<Action> tpmList = new List<Action>();
            // Site content and common files land at the web role root, while the install bin and
            // the three cloud assembly folders all copy into the same bin folder.
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.MinContent, _webRolePath); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.CommonFiles, _webRolePath); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.Bin, _webRolePath + "bin"); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.WorkArea, _webRolePath + "workarea"); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.AssetManagement, _webRolePath + "AssetManagement"); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.AzureSharedAssembly, _webRolePath + "bin"); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.AzureReferenceBin, _webRolePath + "bin"); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.AzureWebAssembly, _webRolePath + "bin"); });

            WorkParallelizer.ExecuteInParallel(tpmList, System.Threading.ThreadPriority.BelowNormal, true);

            #region parallel Work
            List<Action> tpmNonIISList = new List<Action>();
            // This batch runs after the copy batch because it replaces web.config with the cloud
            // template and deletes files the copies may have brought in: the solution file, the
            // IIS7 config and the host's sync client certificate files.
            tpmNonIISList.Add(() =>
            {
                File.Delete(_webRolePath + "web.config");
                File.Copy(PathInfo.AzureConfig + "web.cloud.config", _webRolePath + "web.config", true);
            });
            tpmNonIISList.Add(() => { File.Delete(_webRolePath + "CMS400min.sln"); });
            tpmNonIISList.Add(() => { File.Delete(_webRolePath + "IIS7Web.config"); });
            // File names start with the current host name, so host web1 gives web1_SyncClient.cer;
            // File.Delete does nothing when the file is absent.
            tpmNonIISList.Add(() => { File.Delete(_webRolePath + ServiceConfiguration.GetHostName() + "_SyncClient.cer"); });
            tpmNonIISList.Add(() => { File.Delete(_webRolePath + ServiceConfiguration.GetHostName() + "_SyncClient.pfx"); });
            tpmNonIISList.Add(() => { File.Delete(_webRolePath + ServiceConfiguration.GetHostName() + "_SyncClient.pvk"); });

            WorkParallelizer.ExecuteInParallel(tpmNonIISList, System.Threading.ThreadPriority.BelowNormal, true);
            #endregion


            RaiseFormatedMessage("Copying website files(s) ended...");

            RaiseFormatedMessage("Updating configuration files(s) started...");

            XmlDocument xmlDoc = new XmlDocument();
            // The cloud web.config copied above is loaded, patched in turn by the connection
            // string, app setting, machine key and data cache helpers, and then saved once.
            xmlDoc.Load(_webRolePath + "web.config");

            FixConnectionString(xmlDoc, _webSite);

            FixAppSettings(xmlDoc, _serviceRequest, _webSite);

            FixMachineKey(xmlDoc);

            FixDataCacheClients(xmlDoc, _webSite);

            xmlDoc.Save(_webRolePath + "web.config");

            // Update Setup Script File
            using (TextReader reader = File.OpenText(PathInfo.AzureWebAssembly + "startuptask.cmd"))
            {
                // The template is read from the cloud web assembly folder, and the
                // [SynchronizeTask] placeholder is replaced with the agent's sync command carrying
                // the storage account name and key. FileMode.Create truncates any startuptask.cmd
                // already in bin.
                using (FileStream fs = File.Open(_webRolePath + "bin\\startuptask.cmd", FileMode.Create, FileAccess.ReadWrite))
                {
                    using (StreamWriter writer = new StreamWriter(fs))
                    {
                        string fileContent = reader.ReadToEnd();
                        fileContent = fileContent.Replace("[SynchronizeTask]", "Jallavik.Azure.Agent.exe /service-command:sync /storage-name:" + ((StorageAccount)_serviceRequest).StorageAccountID + " /storage-key:" + ((StorageAccount)_serviceRequest).StorageAccountKey);

                        writer.WriteLine(fileContent);

                    }
                }
            }

            string webRoleEntryName = "";
            // A missing or empty webRoleEntryName setting gives an empty string, and a value such
            // as X becomes ;X. The result is passed as the sixth argument to CSPACK_ARGS.
            if (System.Configuration.ConfigurationManager.AppSettings["webRoleEntryName"] != null)
            {
                webRoleEntryName = System.Configuration.ConfigurationManager.AppSettings["webRoleEntryName"];
                if (!string.IsNullOrEmpty(webRoleEntryName))
                {
                    webRoleEntryName = ";" + webRoleEntryName;
                }
                else
                {
                    webRoleEntryName = "";
                }
            }

            using (StreamWriter writer = new StreamWriter(_serviceRequest.LocalDeploymentRootDirectory + _serviceRequest.SubscriptionID + "\\" + _serviceRequest.CloudServiceName + "\\create.cmd"))
            {
                if (!string.IsNullOrEmpty(PathInfo.AzureSdkBinPath))
                {
                    // When the SDK bin path is configured, PATH is set to it so that cspack.exe
                    // resolves from there.
                    writer.WriteLine("set path=" + PathInfo.AzureSdkBinPath);
                }
                // CSPACK_ARGS receives, in this order, the service folder, the package file path,
                // the service name, the web role folder, the role property file and the entry name
                // suffix.
                writer.WriteLine("cspack.exe " + string.Format(GlobalVariable.CSPACK_ARGS, _serviceDefPath, _packageFullPath, _serviceRequest.CloudServiceName, _webRolePath, PathInfo.AzureConfig + "roleproperty.txt", webRoleEntryName));
            }

            RaiseFormatedMessage("Updating configuration files(s) ended...");
            RaiseFormatedMessage("Copying worker files(s) started...");
            File.Copy(PathInfo.AzureConfig + "Jallavik.Azure.Worker.dll.config", _workerRolePath + "Jallavik.Azure.Worker.dll.config", true);
            #region parallel Work


            tpmList.Clear();
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.AzureSharedAssembly, _workerRolePath); });
            tpmList.Add(() => { FileHelper.CopyDirectory(PathInfo.AzureReferenceBin, _workerRolePath); });
            tpmList.Add(() => { FileHelper.CopyFiles(PathInfo.ServiceLocation, _workerRolePath, "*.dll"); });
            tpmList.Add(() =>
            {
                FileHelper.CopyDirectory(PathInfo.AzureWorkerAssembly, _workerRolePath);
                // This message is raised from inside the last action, so it may appear before the
                // other worker copies finish.
                RaiseFormatedMessage("Copying worker files(s) ended...");
            });
            WorkParallelizer.ExecuteInParallel(tpmList, System.Threading.ThreadPriority.BelowNormal, true);
            #endregion
            RaiseFormatedMessage("Updating worker configuration file started...");
            // update Worker AppSettings
            xmlDoc.Load(_workerRolePath + "Jallavik.Azure.Worker.dll.config");
            FixAppSettings(xmlDoc, _serviceRequest, _webSite);
            xmlDoc.Save(_workerRolePath + "Jallavik.Azure.Worker.dll.config");
            RaiseFormatedMessage("Updating worker configuration file ended...");


            RaiseFormatedMessage("creating package started...");

            ExecuteShellCommand.Execute("create.cmd", true, _serviceRequest.LocalDeploymentRootDirectory + _serviceRequest.SubscriptionID + "\\" + _serviceRequest.CloudServiceName);
            RaiseFormatedMessage("creating package ended...");
            // Success is decided only by whether the package file exists; the result of running
            // create.cmd is not checked.
            if (!File.Exists(_packageFullPath))
            {
                throw new Exception("Package creation failed.");
            }
        }
    }
}

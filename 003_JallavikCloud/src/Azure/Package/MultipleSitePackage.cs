/*
 * Builds an Azure cloud service package for a request with several web sites and one worker role,
 * under a folder tree of root\subscription\service. The constructor computes every path, deletes
 * the previous service folder and prepares the package, web and worker folders. BuildPackage then
 * runs the steps in a fixed order. CopyConfigFiles writes the service definition and cloud
 * configuration. FixStartupTask stages the startup script and agent into the base web bin. Each
 * site is then copied into its own numbered subfolder with its web.config patched, and
 * CreateWorkerFolder stages the worker, writes create.cmd and runs cspack. The mutable
 * _webRolePath and _webSite fields carry the current site from BuildPackage into
 * CreateWebSiteFolder.
 */
namespace Jallavik.Cloud.Azure.Package
{
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.IO;
    using System.Xml;
    using Jallavik.Cloud.Azure.Installer;
    using Jallavik.Cloud.Common;
    using Jallavik.WindowsServices.Common;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Implements ICloudAppPackage on top of the XML patching helpers in PackageHelper; each
    /// instance holds the paths derived from one CloudServiceRequest.
    /// </summary>
    public class MultipleSitePackage : PackageHelper, ICloudAppPackage
    {
        /// <summary>
        /// Service folder without a trailing backslash; ServiceDefinition.csdef is written here and
        /// the folder is passed to cspack as the definition location.
        /// </summary>
        private string _serviceDefPath = string.Empty;
        private string _packageFullPath = string.Empty;
        /// <summary>
        /// Base web role folder ending in _web\; BuildPackage appends the site index to it for each
        /// site, e.g. ...\shop_web\0\, and restores the base afterwards.
        /// </summary>
        private string _webRolePath = string.Empty;
        private string _customFilePath = string.Empty;
        private string _workerRolePath = string.Empty;
        private string _packageLocation = string.Empty;

        private CloudServiceRequest _serviceRequest;
        /// <summary>
        /// Site being staged; BuildPackage sets it before each CreateWebSiteFolder call, and it
        /// still holds the last site when CreateWorkerFolder runs.
        /// </summary>
        private SiteInfo _webSite;

        #region ctor
        public MultipleSitePackage(CloudServiceRequest servicesRequest)
        {
            Events = new System.ComponentModel.EventHandlerList();
            this._serviceRequest = servicesRequest;

            // Paths are built by plain concatenation, so LocalDeploymentRootDirectory is expected
            // to end with a backslash. For example, root C:\deploy\, subscription S1 and service
            // shop give C:\deploy\S1\shop\package\.
            _packageLocation = this._serviceRequest.LocalDeploymentRootDirectory +
                               this._serviceRequest.SubscriptionID + @"\" +
                               this._serviceRequest.CloudServiceName + @"\" +
                               @"package\";
            _customFilePath = this.GetCustomUploadPath(string.Empty) +
                               this._serviceRequest.SubscriptionID + @"\" +
                               this._serviceRequest.CloudServiceName + @"\" +
                               this._serviceRequest.CloudServiceName + @"\";

            _webRolePath = this._serviceRequest.LocalDeploymentRootDirectory +
                                this._serviceRequest.SubscriptionID + @"\" +
                                this._serviceRequest.CloudServiceName + @"\" +
                                this._serviceRequest.CloudServiceName + @"_web\";

            _serviceDefPath = this._serviceRequest.LocalDeploymentRootDirectory +
                               this._serviceRequest.SubscriptionID + @"\" +
                               this._serviceRequest.CloudServiceName;

            // For example C:\deploy\S1\shop\package\shop.cspkg; CreateWorkerFolder treats the
            // existence of this file as proof that cspack succeeded.
            _packageFullPath = this._packageLocation + this._serviceRequest.CloudServiceName + ".cspkg";

            _workerRolePath = this._serviceRequest.LocalDeploymentRootDirectory +
                               this._serviceRequest.SubscriptionID + @"\" +
                               this._serviceRequest.CloudServiceName + @"\" +
                               this._serviceRequest.CloudServiceName + @"_worker\";

            // The whole previous service tree is removed first. RemoveOldDirectories swallows
            // errors, so a first build with no existing folder still proceeds.
            this.RemoveOldDirectories(
                this._serviceRequest.LocalDeploymentRootDirectory +
                                                this._serviceRequest.SubscriptionID + @"\" +
                                                this._serviceRequest.CloudServiceName);
            // These run after the delete, so the folders that later copies write into are
            // validated against the emptied tree.
            FileHelper.ValidateDirectoryPath(_packageLocation);
            FileHelper.ValidateDirectoryPath(_workerRolePath);
            FileHelper.ValidateDirectoryPath(_webRolePath);
        }
        #endregion

        /// <summary>
        /// Writes startuptask.cmd into the base web role bin folder, replacing the
        /// [SynchronizeTask] placeholder with an agent sync command that carries the storage
        /// account name and key. It then copies the agent executable and the Azure runtime
        /// assemblies beside the script, overwriting older copies.
        /// </summary>
        private void FixStartupTask()
        {
            // File.Open with FileMode.Create creates the file but not its directory, so the bin
            // folder is validated first.
            FileHelper.ValidateDirectoryPath(this._webRolePath + @"bin");

            using (TextReader tr = File.OpenText(PathInfo.AzureWebAssembly + @"startuptask.cmd"))
            {
                using (FileStream fs = File.Open(this._webRolePath + @"bin\startuptask.cmd", FileMode.Create, FileAccess.ReadWrite))
                {
                    using (StreamWriter sw = new StreamWriter(fs))
                    {
                        // The whole template is read and written in one step, and Replace swaps
                        // every occurrence of the placeholder.
                        sw.WriteLine(tr.ReadToEnd().Replace("[SynchronizeTask]", @"Jallavik.Azure.Agent.exe /service-command:sync /storage-name:" + this._serviceRequest.StorageAccountID + " /storage-key:" + this._serviceRequest.StorageAccountKey));
                    }
                }
            }

            File.Copy(PathInfo.AzureWebAssembly + @"Jallavik.Azure.Agent.exe", this._webRolePath + @"bin\Jallavik.Azure.Agent.exe", true);
            File.Copy(PathInfo.AzureSharedAssembly + @"Microsoft.Web.Administration.dll", this._webRolePath + @"bin\Microsoft.Web.Administration.dll", true);
            File.Copy(PathInfo.AzureSharedAssembly + @"Microsoft.WindowsAzure.CloudDrive.dll", this._webRolePath + @"bin\Microsoft.WindowsAzure.CloudDrive.dll", true);
            File.Copy(PathInfo.AzureSharedAssembly + @"Microsoft.WindowsAzure.Diagnostics.dll", this._webRolePath + @"bin\Microsoft.WindowsAzure.Diagnostics.dll", true);
            File.Copy(PathInfo.AzureSharedAssembly + @"Microsoft.WindowsAzure.ServiceRuntime.dll", this._webRolePath + @"bin\Microsoft.WindowsAzure.ServiceRuntime.dll", true);
            File.Copy(PathInfo.AzureSharedAssembly + @"Microsoft.WindowsAzure.StorageClient.dll", this._webRolePath + @"bin\Microsoft.WindowsAzure.StorageClient.dll", true);
        }

        /// <summary>
        /// Fills the folder currently in _webRolePath, which BuildPackage sets per site, and
        /// rewrites its web.config for _webSite.
        /// </summary>
        private void CreateWebSiteFolder()
        {
            this.RaiseFormatedMessage("Copying website files(s) started...");            

            // Each site starts from an empty copy of its folder. Directory.Delete throws if the
            // folder is missing, so BuildPackage validates the path before calling this method.
            Directory.Delete(this._webRolePath, true);

            // Content is layered in this order: site content, then common files, then bin
            // assemblies, with the Azure web assemblies copied into bin last.
            FileHelper.CopyDirectory(PathInfo.MinContent, this._webRolePath);
            FileHelper.CopyDirectory(PathInfo.CommonFiles, this._webRolePath);
            FileHelper.CopyDirectory(PathInfo.Bin, this._webRolePath + @"bin");
            FileHelper.CopyDirectory(PathInfo.AzureSharedAssembly, this._webRolePath + @"bin");
            FileHelper.CopyDirectory(PathInfo.AzureReferenceBin, this._webRolePath + @"bin");
            FileHelper.CopyDirectory(PathInfo.AzureWebAssembly, this._webRolePath + @"bin");
            // The site's own web.config is replaced by the cloud template, which the patch steps
            // below then edit.
            File.Delete(this._webRolePath + @"web.config");
            File.Copy(PathInfo.AzureConfig + @"web.cloud.config", this._webRolePath + @"web.config", true);
            File.Delete(this._webRolePath + @"CMS400min.sln");
            File.Delete(this._webRolePath + "IIS7Web.config");
            // Removes the _SyncClient certificate and key files named after this host, so they do
            // not stay in the site folder.
            File.Delete(this._webRolePath + @"" + ServiceConfiguration.GetHostName() + "_SyncClient.cer");
            File.Delete(this._webRolePath + @"" + ServiceConfiguration.GetHostName() + "_SyncClient.pfx");
            File.Delete(this._webRolePath + @"" + ServiceConfiguration.GetHostName() + "_SyncClient.pvk");

            this.RaiseFormatedMessage("Copying website files(s) ended...");

            this.RaiseFormatedMessage("Updating configuration files(s) started...");

            // All four fix-ups work on one in-memory document, which is saved once at the end.
            XmlDocument sourceXmlDoc = new XmlDocument();
            sourceXmlDoc.Load(this._webRolePath + @"web.config");

            FixConnectionString(sourceXmlDoc, _webSite);
            FixAppSettings(sourceXmlDoc, this._serviceRequest, _webSite);

            // A new machine key is added only when web.config has none; an existing key is kept.
            FixMachineKey(sourceXmlDoc);

            FixDataCacheClients(sourceXmlDoc, _webSite);

            sourceXmlDoc.Save(this._webRolePath + @"web.config");
        }

        /// <summary>
        /// Stages the worker files and patches their config, writes create.cmd and runs it, then
        /// checks that the package exists. It must run after every site folder and the service
        /// definition are in place, because cspack reads them.
        /// </summary>
        private void CreateWorkerFolder()
        {
            //Creating worker package.
            XmlDocument sourceXmlDoc = new XmlDocument();

            this.RaiseFormatedMessage("Copying worker files(s) started...");
            File.Copy(PathInfo.AzureConfig + @"Jallavik.Azure.Worker.dll.config", this._workerRolePath + @"Jallavik.Azure.Worker.dll.config", true);
            FileHelper.CopyDirectory(PathInfo.AzureSharedAssembly, this._workerRolePath);
            FileHelper.CopyDirectory(PathInfo.AzureReferenceBin, this._workerRolePath);
            // Only the *.dll files from ServiceLocation are copied, not the rest of that folder.
            FileHelper.CopyFiles(PathInfo.ServiceLocation, this._workerRolePath, @"*.dll");
            FileHelper.CopyDirectory(PathInfo.AzureWorkerAssembly, this._workerRolePath);
            this.RaiseFormatedMessage("Copying worker files(s) ended...");

            this.RaiseFormatedMessage("Updating worker configuration file ended...");
            //Update worker cloud config file in workerdeploy folder		
            sourceXmlDoc.Load(this._workerRolePath + @"Jallavik.Azure.Worker.dll.config");
            FixAppSettings(sourceXmlDoc, this._serviceRequest, _webSite);
            //Save the configuration
            sourceXmlDoc.Save(this._workerRolePath + @"Jallavik.Azure.Worker.dll.config");
            this.RaiseFormatedMessage("Updating worker configuration file ended...");

            var entryName = string.Empty;
            // A missing or empty setting yields an empty suffix; a value such as MyEntry becomes
            // ;MyEntry and is passed as the last cspack format argument.
            if (ConfigurationManager.AppSettings["webRoleEntryName"] != null)
            {
                entryName = ConfigurationManager.AppSettings["webRoleEntryName"];

                if (!string.IsNullOrEmpty(entryName))
                    entryName = ";" + entryName;
                else
                    entryName = string.Empty;
            }

            // The script sits in the service folder, which is also its working directory below;
            // StreamWriter overwrites any earlier create.cmd.
            using (StreamWriter sw = new StreamWriter(this._serviceRequest.LocalDeploymentRootDirectory + this._serviceRequest.SubscriptionID + "\\" + this._serviceRequest.CloudServiceName + "\\" + @"create.cmd"))
            {
                // PATH is set only when an SDK bin path is configured; otherwise cspack.exe must
                // already be reachable through the existing PATH.
                if (!string.IsNullOrEmpty(PathInfo.AzureSdkBinPath))
                    sw.WriteLine("set path=" + PathInfo.AzureSdkBinPath);

                // Format arguments in order: service definition folder, package file, service
                // name, base web role folder, roleproperty.txt, entry name suffix.
                sw.WriteLine("cspack.exe " + string.Format(GlobalVariable.CSPACK_ARGS, this._serviceDefPath, this._packageFullPath, this._serviceRequest.CloudServiceName, this._webRolePath, PathInfo.AzureConfig + @"roleproperty.txt", entryName));
            }

            this.RaiseFormatedMessage("Updating configuration files(s) ended...");

            this.RaiseFormatedMessage("creating package started...");
            ExecuteShellCommand.Execute("create.cmd", true,
            this._serviceRequest.LocalDeploymentRootDirectory + this._serviceRequest.SubscriptionID + "\\" + this._serviceRequest.CloudServiceName);
            this.RaiseFormatedMessage("creating package ended...");

            // The old tree was deleted in the constructor, so a leftover package from an earlier
            // build cannot satisfy this check.
            if (!File.Exists(this._packageFullPath))
            {
                throw new Exception("Package creation failed.");
            }
        }

        /// <summary>
        /// Writes ServiceDefinition.csdef with the service and role names and VM sizes, and expands
        /// the template's single Site and InputEndpoint into one of each per web site. It then
        /// writes ServiceConfiguration.Cloud.cscfg into the package folder with names, instance
        /// count and any empty storage settings filled in.
        /// </summary>
        private void CopyConfigFiles()
        {
            string serviceDefPath = this._serviceDefPath + @"\ServiceDefinition.csdef";
            File.Copy(PathInfo.AzureConfig + @"ServiceDefinition.csdef", serviceDefPath, true);

            XmlDocument serviceDefinitionXml = new XmlDocument();
            serviceDefinitionXml.Load(serviceDefPath);

            // Each lookup takes the first matching element, so the template must contain these
            // elements and attributes or a NullReferenceException is thrown.
            serviceDefinitionXml.GetElementsByTagName("ServiceDefinition")[0].Attributes["name"].Value = this._serviceRequest.CloudServiceName;
            serviceDefinitionXml.GetElementsByTagName("WebRole")[0].Attributes["name"].Value = this._serviceRequest.CloudServiceName + "_web";
            serviceDefinitionXml.GetElementsByTagName("WebRole")[0].Attributes["vmsize"].Value = this._serviceRequest.WebVMSize;
            serviceDefinitionXml.GetElementsByTagName("WorkerRole")[0].Attributes["name"].Value = this._serviceRequest.CloudServiceName + "_worker";
            serviceDefinitionXml.GetElementsByTagName("WorkerRole")[0].Attributes["vmsize"].Value = this._serviceRequest.WorkerVMSize;

            // The first Site and InputEndpoint are cloned as prototypes before their containers
            // are emptied below.
            XmlNode siteNodecloned = serviceDefinitionXml.GetElementsByTagName("Site")[0].CloneNode(true);

            XmlNode endpointNodeClone = serviceDefinitionXml.GetElementsByTagName("InputEndpoint")[0].CloneNode(true);
            XmlNode endpointNode;
            XmlNode siteNode;

            // XmlElement.RemoveAll removes the attributes of Endpoints and Sites as well as their
            // children.
            serviceDefinitionXml.GetElementsByTagName("Endpoints")[0].RemoveAll();
            serviceDefinitionXml.GetElementsByTagName("Sites")[0].RemoveAll();

            List<int> portList = new List<int>();

            // The internal endpoint goes in first, followed by one input endpoint per distinct
            // port.
            this.AddInternalEndpoint(serviceDefinitionXml);

            for (int i = 0; i < _serviceRequest.WebSites.Count; i++)
            {
                endpointNode = endpointNodeClone.CloneNode(true);
                // With sites on ports 80, 80 and 443, only JallavikWebEndpoint80 and
                // JallavikWebEndpoint443 are created, and both port-80 sites bind to the same
                // endpoint name.
                if (!portList.Contains(_serviceRequest.WebSites[i].Port))
                {
                    endpointNode.Attributes["name"].Value = "JallavikWebEndpoint" + _serviceRequest.WebSites[i].Port;
                    endpointNode.Attributes["port"].Value = _serviceRequest.WebSites[i].Port.ToString();

                    serviceDefinitionXml.GetElementsByTagName("Endpoints")[0].AppendChild(endpointNode);
                    portList.Add(_serviceRequest.WebSites[i].Port);
                }
                siteNode = siteNodecloned.CloneNode(true);
                // Only the first child of each Site child is inspected, e.g. the Binding inside
                // Bindings. Its name and endpointName both get the port's endpoint name. A
                // hostHeader is added only when the site has one and the template binding lacks
                // it.
                for (int j = 0; j < siteNode.ChildNodes.Count; j++)
                {
                    if (siteNode.ChildNodes[j].ChildNodes[0].Name == "Binding")
                    {
                        siteNode.ChildNodes[j].ChildNodes[0].Attributes["name"].Value = siteNode.ChildNodes[j].ChildNodes[0].Attributes["endpointName"].Value = "JallavikWebEndpoint" + _serviceRequest.WebSites[i].Port;
                        if (!string.IsNullOrEmpty(_serviceRequest.WebSites[i].HostHeader) && siteNode.ChildNodes[j].ChildNodes[0].Attributes["hostHeader"] == null)
                        {
                            siteNode.ChildNodes[j].ChildNodes[0].Attributes.Append(this.CreateAttribute(serviceDefinitionXml, "hostHeader", _serviceRequest.WebSites[i].HostHeader));
                        }
                    }
                }
                // For service shop and index 1 this gives site shop_web1 with physicalDirectory
                // shop_web\1, the folder BuildPackage fills for that index; a physicalDirectory
                // already in the template is kept.
                siteNode.Attributes["name"].Value = this._serviceRequest.CloudServiceName + "_web" + i;
                if (siteNode.Attributes["physicalDirectory"] == null)
                {
                    siteNode.Attributes.Append(this.CreateAttribute(serviceDefinitionXml, "physicalDirectory", this._serviceRequest.CloudServiceName + "_web\\" + i));
                }

                serviceDefinitionXml.GetElementsByTagName("Sites")[0].AppendChild(siteNode);
            }

            serviceDefinitionXml.Save(serviceDefPath);
            serviceDefinitionXml = null;


            // The variable is reused for the .cscfg, which goes into the package folder beside the
            // .cspkg.
            serviceDefPath = this._serviceRequest.LocalDeploymentRootDirectory + this._serviceRequest.SubscriptionID + "\\" + this._serviceRequest.CloudServiceName + "\\" + @"package\ServiceConfiguration.Cloud.cscfg";
            File.Copy(PathInfo.AzureConfig + @"ServiceConfiguration.Cloud.cscfg", serviceDefPath, true);

            serviceDefinitionXml = new XmlDocument();
            serviceDefinitionXml.Load(serviceDefPath);

            serviceDefinitionXml.GetElementsByTagName("ServiceConfiguration")[0].Attributes["serviceName"].Value =
                this._serviceRequest.CloudServiceName;
            serviceDefinitionXml.GetElementsByTagName("Role")[0].Attributes["name"].Value =
                this._serviceRequest.CloudServiceName + "_web";

            // The template must hold at least two Role elements, the web role first and the worker
            // second.
            serviceDefinitionXml.GetElementsByTagName("Role")[1].Attributes["name"].Value =
                this._serviceRequest.CloudServiceName + "_worker";

            serviceDefinitionXml.GetElementsByTagName("Instances")[0].Attributes["count"].Value =
                Convert.ToString(this._serviceRequest.InstanceCount);

            foreach (XmlNode configSecion in serviceDefinitionXml.GetElementsByTagName("ConfigurationSettings"))
            {
                if (configSecion != null)
                {
                    foreach (XmlNode item in configSecion.ChildNodes)
                    {
                        if (item.Attributes != null)
                        {
                            try
                            {
                                string keyName = item.Attributes.GetNamedItem("name").Value;
                                switch (keyName)
                                {
                                    case "BlobOrCdnUrl":
                                        if (string.IsNullOrEmpty(item.Attributes.GetNamedItem("value").Value))
                                        {
                                            item.Attributes.GetNamedItem("value").Value = string.IsNullOrEmpty(_serviceRequest.CDNEndpoint) ? "http://" + _serviceRequest.StorageAccountID + ".blob.core.windows.net/" : _serviceRequest.CDNEndpoint;
                                        }
                                        break;
                                    case "Microsoft.WindowsAzure.Plugins.Diagnostics.ConnectionString":

                                    case "DataConnectionString":
                                        if (string.IsNullOrEmpty(item.Attributes.GetNamedItem("value").Value))
                                        {
                                            item.Attributes.GetNamedItem("value").Value = string.Format("DefaultEndpointsProtocol=https;AccountName={0};AccountKey={1}", this._serviceRequest.StorageAccountID, this._serviceRequest.StorageAccountKey);
                                        }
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

            serviceDefinitionXml.Save(serviceDefPath);
            serviceDefinitionXml = null;
        }

        /// <summary>
        /// Runs the whole build. With two sites, shop_web\0\ and shop_web\1\ are filled, matching
        /// the physicalDirectory values written by CopyConfigFiles. With no sites, the loop is
        /// skipped and _webSite stays unset.
        /// </summary>
        public void BuildPackage()
        {  
            this.CopyConfigFiles();
            this.FixStartupTask();

            string tmppath = this._webRolePath;

            for (int i = 0; i < this._serviceRequest.WebSites.Count ; i++)
            {
                // The path is reset on every pass, so indices do not accumulate into paths like
                // 0\1\.
                this._webRolePath = tmppath;
                this._webRolePath += i + @"\";
                _webSite = this._serviceRequest.WebSites[i];
                FileHelper.ValidateDirectoryPath(this._webRolePath);
                this.CreateWebSiteFolder();
            }
            // The base path is restored because create.cmd passes the base web role folder to
            // cspack.
            this._webRolePath = tmppath; 
            this.CreateWorkerFolder();
        }
    }
}

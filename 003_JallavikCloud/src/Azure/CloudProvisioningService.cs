/*
 * Carries out cloud provisioning commands for one request. Azure commands run on the Azure
 * managers, and Amazon commands are handed to AmazonProvisioningService. RunAzureServiceCommand
 * must run first: it stores the validated request and its first web site, which
 * ExecuteCloudCommand and every helper read. Each command creates the managers it needs and routes
 * their ProgressChanged events through _depMgr_CloudCommandProgress to this object's own
 * OnProgressChanged. The finally block in ExecuteCloudCommand detaches those handlers. Creating a
 * deployment runs in ordered phases: setting up the hosted service, database and containers; then
 * the package, certificate and database; then the deployment itself.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq.Expressions;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using Jallavik.Cloud.Amazon.Deployment;
using Jallavik.Cloud.Azure.Installer;
using Jallavik.Cloud.Azure.Package;
using Jallavik.Cloud.Azure.ServiceManagement;
using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;

using Microsoft.SqlServer.Server;
using Microsoft.WindowsAzure.StorageClient;

using AmazonProvisioningService=Jallavik.Cloud.Amazon.Deployment.AmazonProvisioningService;

namespace Jallavik.Cloud.Azure {
    public class CloudProvisioningService : HandleProgressChangeEvent, ICloudProvisioningService {
        private const string SQLJOB = "SQL";
        private const string PACKAGEJOB = "Package";
        private const string STORAGEJOB = "Storage";
        private const string DEPLOYMENTJOB = "Deployment";
        private DeploymentManager _depMgr;
        private HostedServiceManager _hostMgr;
        private CertificateManager _certMgr;
        private SQLAzureManager _sqlMgr;
        private SubscriptionManager _subMgr;
        private CloudServiceRequest _csRequest;
        private SiteInfo _webSite;
        private AzureStorageHelper _stgHlp;

        public SQLAzureManager SQLAzure
        {
			get
			{
			    return this._sqlMgr;
			}
        }

        public CloudServiceRequest RequestInfo {
            get { return _csRequest; }
        }

        private object _lock = new object();

        private readonly List<string> jobList = new List<string>() {
            SQLJOB,
            PACKAGEJOB,
            STORAGEJOB,
            DEPLOYMENTJOB
        };

        /// <summary>
        /// A per-instance log path under the application folder, unique through a new GUID.
        /// ExecuteCloudCommand only makes sure its directory exists.
        /// </summary>
        private readonly string _progressLog = System.Web.Hosting.HostingEnvironment.ApplicationPhysicalPath + "TellaraSyncStatus\\" + Guid.NewGuid() + ".log";

        /// <summary>
        /// Expects _webSite and _csRequest to be set already. Every command first builds a SQL
        /// manager from the site's database settings and a storage helper without creating
        /// containers. Only then does it branch on the command.
        /// </summary>
        public void ExecuteCloudCommand(CloudCommandType commandType) {
            try {

                try {
                    FileInfo fi = new FileInfo(_progressLog);

                    if (!Directory.Exists(fi.DirectoryName)) {
                        Directory.CreateDirectory(fi.DirectoryName);
                    }
                }
                catch {
                }

                _sqlMgr = new SQLAzureManager(_webSite.DatabaseServer, _webSite.DatabaseUser, _webSite.DatabasePassword, _webSite.DatabaseName);
                this.InitStorageContainers(false);
                switch (commandType) {
                    case CloudCommandType.GetStatus:
                        _depMgr = new DeploymentManager(_csRequest);
                        _depMgr.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
                        _depMgr.UpdateDeploymentStatus();
                        break;

                    case CloudCommandType.IncreaseInstances:
                        _depMgr = new DeploymentManager(_csRequest);
                        _depMgr.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
                        _subMgr = new SubscriptionManager(_csRequest);
                        var sub = _subMgr.GetSubscription();
                        // Example: WebVMSize "medium" and InstanceCount 3 need 1 + 2*3 = 7 cores;
                        // the instance change goes ahead only when MaxCoreCount is at least 7.
                        if (sub.MaxCoreCount >= this.RequiredCoreCount()) {
                            _depMgr.ChangeDeploymentConfig(_csRequest.InstanceCount);
                        } else {
					        throw new Exception("Not enough core availble.  MaxCoreCount:" + sub.MaxCoreCount);
                        }
                        break;

                    case CloudCommandType.Delete:
				        // DeleteOptions is a flag set. The three parts are checked independently,
				        // and each swallows its own errors so later parts still run. The status is
				        // set to "Suspended" and pushed before the deployment is deleted.
				        if ((_csRequest.DeleteOptions & CloudResourceDeleteType.ResourceGroup)	== CloudResourceDeleteType.ResourceGroup)
				        {
                            try
                            {
                                _csRequest.DeploymentStatus = "Suspended";
                                _depMgr = new DeploymentManager(_csRequest);
						        _depMgr.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
						        _depMgr.UpdateDeploymentStatus();
						        _depMgr.DeleteDeployment();
					        }
                            catch { }
				        }
				        if ((_csRequest.DeleteOptions & CloudResourceDeleteType.DefaultContainer) == CloudResourceDeleteType.DefaultContainer)
				        {
					        try
					        {
						        DeleteAllDefaultContainer();
					        }
                            catch { }
				        }
				        if ((_csRequest.DeleteOptions & CloudResourceDeleteType.Database) == CloudResourceDeleteType.Database)
				        {
					        try
					        {
						        if (this._sqlMgr==null)
						        {
					                this._sqlMgr = new SQLAzureManager(this._webSite.DatabaseServer, this._webSite.DatabaseUser, this._webSite.DatabasePassword, this._webSite.DatabaseName);						        
						        }
						        this._sqlMgr.DropDatabase();
					        }
                            catch { }
				        }
                        break;

                    case CloudCommandType.Swap:
                        _depMgr = new DeploymentManager(_csRequest);
                        // No progress handler is attached to this manager, so a swap reports no
                        // progress.
                        _depMgr.SwapDeployment();
                        break;

                    case CloudCommandType.CreateDeployment:
                        this.CreateAzureDeployment();
                        break;
                }

            } catch (Exception) {
                // Rethrows with the original stack; the finally block still runs.
                throw;
            }
            finally { 
                // Removing a newly built delegate works because delegates compare equal by target
                // and method, so the handler added earlier is the one removed.
                if (this._stgHlp != null) { this._stgHlp.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress); }
                if (this._hostMgr != null) { this._hostMgr.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress); }
                if (this._certMgr != null) { this._certMgr.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress); }
                if (this._depMgr != null) { this._depMgr.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress); }
            }
            
        }

        /// <summary>
        /// A hosted service counts as missing when GetProperties returns null or throws
        /// CommunicationException; any other exception propagates. Phase one runs in parallel: it
        /// creates the service if needed, checks the database and creates the default containers.
        /// Phase two needs phase one's storage helper and uploads the package, adds the certificate
        /// and optionally sets up the database. Only after both phases is the deployment created.
        /// </summary>
        private void CreateAzureDeployment() {
            bool hostedServiceExists = true;
            _hostMgr = new HostedServiceManager(_csRequest);
            _hostMgr.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
            try {
                var service = _hostMgr.GetProperties();
                if (service == null) {
                    hostedServiceExists = false;
                }
            } catch (CommunicationException) {
                hostedServiceExists = false;
            }
            catch(Exception) {
                throw;
            }

            var processList = new List<Action>();
            if (!hostedServiceExists) {
                processList.Add(() => this._hostMgr.CreateHostedService());
            }

            processList.Add(() => {
                this._sqlMgr.CheckIfDbExists();
            });

            processList.Add(() => {
                this.InitStorageContainers(true);
            });

			ThreadPriority tp = System.Threading.ThreadPriority.BelowNormal;
			WorkParallelizer.ExecuteInParallel(processList, tp, true);
            // The list is reused, so it is cleared to keep phase-one actions from running again in
            // phase two.
            processList.Clear();

            // The package is built and uploaded in one action so the upload always follows the
            // build.
            if (_csRequest.CreatePackage) {
                processList.Add(() => {
                    this.CreatePackage();
                    this.UploadPackage();
                });
            } else {
                processList.Add(() => {
                    this.UploadPackage();
                });
            }
            _certMgr = new CertificateManager(_csRequest);
            _certMgr.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);

            processList.Add(() => {
                this._certMgr.AddCertificate();
            });

            // With database setup included, phase two runs through TaskParallelizer; otherwise
            // through WorkParallelizer at the same below-normal priority as phase one.
            if (this._csRequest.WebSites[0].CreateDatabase) {
                processList.Add(() => {
                    this.SetupMinDatabase();
                });
			    TaskParallelizer.ExecuteInParallel(processList, TaskCreationOptions.PreferFairness, true);
            } else {
			    WorkParallelizer.ExecuteInParallel(processList, tp, true);
            }

            processList.Clear();            
            Thread.Sleep(5000);
            // The status sent with the new deployment is "Running"; the deployment starts after a
            // fixed five-second pause.
            this._csRequest.DeploymentStatus = "Running";
            this._depMgr = new DeploymentManager(this._csRequest);
            _depMgr.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
            _depMgr.CreateDeployment();
        }

        private void UploadPackage() {
            string deploymentPath = PathInfo.ApplicationPhysicalPath;
            if (String.IsNullOrEmpty(deploymentPath)) {
                // Without an application path, the site's local path is used with trailing slashes
                // trimmed, e.g. "C:/site/" becomes "C:/site/azuredeploy/".
                deploymentPath = (_csRequest.WebSites[0].LocalSitePath.TrimEnd("/".ToCharArray()) + "/azuredeploy/");
            }
            if (!_csRequest.CreatePackage) {
                // For a prebuilt package, a copy under
                // deploymentPath\SubscriptionID\CloudServiceName is first moved into
                // LocalDeploymentDirectory, where the upload looks for it.
                if (File.Exists(deploymentPath + _csRequest.SubscriptionID + "\\" + _csRequest.CloudServiceName + "\\" + _csRequest.PackageFileName)) {
                    FileHelper.SafeMove(deploymentPath + _csRequest.SubscriptionID + "\\" + _csRequest.CloudServiceName + "\\" + _csRequest.PackageFileName, _csRequest.LocalDeploymentDirectory + _csRequest.PackageFileName);
                }
            }
            if (File.Exists(_csRequest.LocalDeploymentDirectory + _csRequest.PackageFileName)) {
                _stgHlp.ParallelUploadFile(_csRequest.LocalDeploymentDirectory + _csRequest.PackageFileName, "ektrondeploy", _csRequest.CloudServiceName);
            } else {
                // A missing package fails the whole phase, whereas a missing configuration file
                // below is skipped silently.
                throw new Exception("Package file is not found.");
            }

            
            if (!_csRequest.CreatePackage) {
                if (File.Exists(deploymentPath + _csRequest.SubscriptionID + "\\" + _csRequest.CloudServiceName + "\\" + _csRequest.CloudConfigFile)) {
                    FileHelper.SafeMove(deploymentPath + _csRequest.SubscriptionID + "\\" + _csRequest.CloudServiceName + "\\" + _csRequest.CloudConfigFile, _csRequest.LocalDeploymentDirectory + _csRequest.CloudConfigFile);
                }
            }
            // The upload looks for the fixed name ServiceConfiguration.Cloud.cscfg, whatever
            // CloudConfigFile holds, and stores it under the service name in the same container as
            // the package.
            if (File.Exists(_csRequest.LocalDeploymentDirectory + "ServiceConfiguration.Cloud.cscfg")) {
                using (var cloudConfigStream = new FileStream(_csRequest.LocalDeploymentDirectory + "ServiceConfiguration.Cloud.cscfg" , FileMode.Open, FileAccess.Read)) {
                    _stgHlp.UploadStream(
                        cloudConfigStream, "ektrondeploy", _csRequest.CloudServiceName + "/ServiceConfiguration.Cloud.cscfg");
                }
            }
        }

        /// <summary>
        /// Forwards progress from every Azure manager and the storage helper to this object's
        /// subscribers.
        /// </summary>
        private void _depMgr_CloudCommandProgress(object sender, CloudCommandProgressEventArgs e) {
            OnProgressChanged(e);
        }

        /// <summary>
        /// Maps the size name, ignoring case, to a per-instance core multiplier plus one. Example:
        /// "large" with 2 instances gives 1 + 4*2 = 9. An unknown size gives a multiplier of 0, so
        /// the result is 1.
        /// </summary>
        private int RequiredCoreCount() {
            var multiplyValue = 0;
            switch (_csRequest.WebVMSize.ToLower()) {
                case "small": multiplyValue = 1; break;
                case "medium": multiplyValue = 2; break;
                case "large": multiplyValue = 4; break;
                case "extralarge": multiplyValue = 8; break;
            }
            return 1 + multiplyValue * _csRequest.InstanceCount;
        }

        /// <summary>
        /// Creates the minimal database first. Then, in parallel, it resizes only when DatabaseSize
        /// is above 1 and sets the license key only when one is given. Any failure is wrapped in
        /// DatabaseCreationFailedException, and the progress handler is detached in every case.
        /// </summary>
        private void SetupMinDatabase() {
            try {
                _sqlMgr.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
                _sqlMgr.SetupMinDatabase();
                var processList = new List<Action>();
                if (_webSite.DatabaseSize > 1) {
                    processList.Add(() => {
                        _sqlMgr.Resize(_webSite.DatabaseSize);
                    });
                }
                if (!String.IsNullOrEmpty(_webSite.LicenseKey)) {
                    processList.Add(() => {
                        _sqlMgr.UpdateLicenseKey(_webSite.LicenseKey);
                    });
                }
                TaskParallelizer.ExecuteInParallel(processList, TaskCreationOptions.PreferFairness, true);
            } catch (Exception ex) {
                throw new DatabaseCreationFailedException("Database creation failed!", ex);
            } finally {
                _sqlMgr.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
            }
        }

        private void DeleteAllDefaultContainer() {
            try {
                _stgHlp = new AzureStorageHelper(_csRequest);
                _stgHlp.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
                // Each call builds a new helper that replaces _stgHlp, and its storage key is
                // copied into the request.
                _csRequest.StorageAccountKey = _stgHlp.StorageKey;
                _stgHlp.DeleteAllDefaultContainer();
            } catch (Exception) {
                throw;
            }
        }

        private void InitStorageContainers(bool createDefaultContainers) {
            try {
                _stgHlp = new AzureStorageHelper(_csRequest);
                _stgHlp.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(_depMgr_CloudCommandProgress);
                _csRequest.StorageAccountKey = _stgHlp.StorageKey;
			    if(createDefaultContainers)
			    {
				    _stgHlp.CreateDefaultContainerIfNotExists();
			    }
            } catch (Exception) {
                throw;
            }
        }

        private void CreatePackage() {
            // The flag is checked again, so calling this on a request without CreatePackage does
            // nothing.
            if (_csRequest.CreatePackage) {
                ICloudAppPackage command = null;
                try {
                    command = new SingleSitePackage(_csRequest);
                    command.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(command_ProgressChanged);
                    command.BuildPackage();
                } catch (Exception ex) {
                    // Build errors are wrapped so callers can tell package failures apart from
                    // other failures.
                    throw new PackageCreationFailedException("Package creation failed!", ex);
                } finally {
                    command.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(command_ProgressChanged);
                }
            }
        }

        /// <summary>
        /// Validation runs before any state is stored, and only the first web site in the request
        /// is used.
        /// </summary>
        public void RunAzureServiceCommand(CloudServiceRequest serviceArgs, CloudCommandType command) {
            CloudServiceHelper.ValidateRequest(serviceArgs);
            _csRequest = serviceArgs;
            _webSite = serviceArgs.WebSites[0];
            ExecuteCloudCommand(command);
        }

        private void provision_ProgressChanged(object sender, CloudCommandProgressEventArgs e) {
            this.OnProgressChanged(e);
        }

        public void RunAmazonServiceCommand(CloudServiceRequest serviceArgs, CloudCommandType CommandType) {
            AmazonProvisioningService amazonProvisioningService = new AmazonProvisioningService(serviceArgs, CommandType);
            amazonProvisioningService.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(provision_ProgressChanged);
            // Progress from the Amazon run is forwarded through provision_ProgressChanged while
            // Execute runs.
            amazonProvisioningService.Execute();
            amazonProvisioningService.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(provision_ProgressChanged);

        }

        public string GetAmazonPublicDns(string StackName, string AccessKey, string SecretKey, int InstanceCount, string Location) {
            Amazon.Deployment.EC2.Compute compute = new Amazon.Deployment.EC2.Compute(AccessKey, SecretKey, Location);
            // Delegates to the EC2 Compute helper, built from the given credentials and location,
            // with the stack name and instance count passed through.
            return compute.GetPublicDnsFromStackName(StackName, InstanceCount);
        }


    }
}

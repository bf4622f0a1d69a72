/*
 * Runs one provisioning command for a hosted site on AWS. The constructor turns the request into
 * API tokens and a common bucket path, and Execute then deploys, tears down, resizes, or stops and
 * starts the site. Deploy and Update build the installer XML and the site configuration XML in
 * memory and upload them through one lazily created common bucket manager before they create or
 * update the stack. All waiting sleeps the calling thread and polls stack status, stack events or
 * S3 listings once a minute, so Execute blocks for tens of minutes. Progress leaves through the
 * inherited progress event.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Net;
using Jallavik.Cloud.Amazon.Deployment.EC2;
using Jallavik.Cloud.Amazon.Deployment.RDS;
using Jallavik.Cloud.Amazon.Storage;
using System.Configuration;
using System.Web.Hosting;
using System.Threading;

using Jallavik.Cloud.Common;
using Jallavik.Cloud.Amazon;

using Jallavik.Cloud.Azure.Installer;
using OptionsParser = Mono.Options;
using Jallavik.FileSync.Common;

namespace Jallavik.Cloud.Amazon.Deployment
{
    /// <summary>
    /// Carries out the single command type fixed at construction. Execute is the only public method
    /// declared here, and it does all the work, so one instance serves one request.
    /// </summary>
    public class AmazonProvisioningService : Azure.HandleProgressChangeEvent
    {
        /// <summary>
        /// Assigned in Execute rather than in the constructor. PutCompletedMarker and every other
        /// use of this field depend on Execute having run first.
        /// </summary>
        S3Manager storage;
        
        /// <summary>
        /// Chooses which branch of Execute's switch runs. It is set once in the constructor and
        /// never changed.
        /// </summary>
        CloudCommandType _cloudCommandType;
        /// <summary>
        /// The service settings taken from the request. The constructor fills in CommonBucketName
        /// here, and GenerateAndUploadInstallXml later reads it back.
        /// </summary>
        ServiceArguments _serviceArguments;
        StringBuilder sbProgress;

        /// <summary>
        /// The whole request. Execute needs it in full for CreateStack, UpdateStack and the
        /// DeleteOptions flags, not just its ServiceArguments.
        /// </summary>
        CloudServiceRequest _cloudServiceArguments;

        /// <summary>
        /// Access key, secret key and region copied from the service arguments. They must be set
        /// before commonBucketManager is first read, because that getter builds its manager from
        /// these tokens.
        /// </summary>
        AWSAPITokens _APITokens;

        /// <summary>
        /// Private alias for _serviceArguments. Almost every setting Execute uses is read through
        /// it.
        /// </summary>
        private ServiceArguments Arguments
        {
            get
            {
                return _serviceArguments;
            }
            set
            {
                _serviceArguments = value;
            }
        }

        /// <summary>
        /// Private alias for the full request. It is used where stack calls or delete flags need
        /// more than the service arguments.
        /// </summary>
        private CloudServiceRequest CloudServiceArguments
        {
            get
            {
                return _cloudServiceArguments;
            }
            set
            {
                _cloudServiceArguments = value;
            }
        }

        CommonBucketManager _commonBucketManager;
        /// <summary>
        /// Builds the manager on first access and returns the same one afterwards. Every existence
        /// check, path lookup and upload in this class therefore shares one manager, holding the
        /// tokens as they stood at that first access.
        /// </summary>
        private CommonBucketManager commonBucketManager
        {
            get
            {
                if (_commonBucketManager == null)
                {
                    _commonBucketManager = new CommonBucketManager(_APITokens);
                }
                return _commonBucketManager;
            }
        }

        /// <summary>
        /// Copies the credentials and the compute location into a new token set, then resolves the
        /// common bucket path with empty name segments and stores it in the service arguments.
        /// </summary>
        public AmazonProvisioningService(CloudServiceRequest args, CloudCommandType type)
        {
            _cloudServiceArguments = args;
            _serviceArguments = args.ServiceArguments;
            _cloudCommandType = type;
            sbProgress = new StringBuilder();

            _APITokens = new AWSAPITokens();
            _APITokens.AccessKey = _serviceArguments.AccessKey;
            _APITokens.SecretKey = _serviceArguments.SecretKey;
            // The compute location doubles as the token region. Execute also passes it as the
            // region to the EC2 and RDS wrappers and when it creates the site bucket.
            _APITokens.Region = _serviceArguments.ComputeArguments.Location;

            // This is the first read of commonBucketManager, so it creates the manager. The token
            // assignments above have to stay ahead of this line.
            _serviceArguments.CommonBucketName = commonBucketManager.GetCommonBucketPath(true, "", "", "", "");
        }

        /// <summary>
        /// Writes the unattended installer settings as UTF-8 XML into a memory stream and uploads
        /// the result as install.xml, passing the stack name for both name arguments. Most values
        /// are fixed. The site name, license key, database name, endpoint and master credentials,
        /// bucket names, keys, instance count and region come from the arguments. Deploy calls it
        /// after any new database server has reported its endpoint. Update calls it only when the
        /// instance count grows.
        /// </summary>
        private void GenerateAndUploadInstallXml()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (XmlTextWriter writer = new XmlTextWriter(memoryStream, System.Text.Encoding.UTF8))
                {

                    writer.WriteStartDocument();

                    // Configuration Information   

                    writer.WriteComment("Choose how you want to install (Silent, Advanced)");

                    // Install is opened here but never closed explicitly. WriteEndDocument closes
                    // it at the end.
                    writer.WriteStartElement("Install");

                    writer.WriteStartElement("InstallType");
                    writer.WriteAttributeString("Value", "silent");
                    writer.WriteEndElement();

                    writer.WriteComment("Set PreReq value to true for amazon setup");
                    writer.WriteStartElement("PreReq");
                    writer.WriteAttributeString("Value", "true");
                    writer.WriteEndElement();

                    writer.WriteComment("Set SkipReboot value to true for amazon setup");
                    writer.WriteStartElement("SkipReboot");
                    writer.WriteAttributeString("Value", "true");
                    writer.WriteEndElement();

                    writer.WriteStartElement("InstallBaseOnly");
                    writer.WriteAttributeString("Value", "true");
                    writer.WriteEndElement();

                    // Site is also left open. Everything from LicenseKey down to the Aws block,
                    // Aws included, ends up nested inside Site.
                    writer.WriteStartElement("Site");

                    writer.WriteComment("Enter a license key for your CMS400 site");

                    writer.WriteStartElement("LicenseKey");
                    writer.WriteAttributeString("Value", Arguments.ComputeArguments.LicenseKey);
                    writer.WriteEndElement();

                    writer.WriteComment("Website to install to");

                    writer.WriteStartElement("WebSite");
                    writer.WriteAttributeString("Value", Arguments.ComputeArguments.Name);
                    writer.WriteEndElement();

                    writer.WriteComment("Only used if PreReq is set to true. Will create a new website based on website,port,physicalwebsitepath, and host values");

                    writer.WriteStartElement("Port");
                    // Port and physical path follow a fixed pattern. For a site named shop, the
                    // path is C:\inetpub\shop and the port is 8080.
                    writer.WriteAttributeString("Value", "8080");
                    writer.WriteEndElement();

                    writer.WriteStartElement("PhysicalWebSitePath");
                    writer.WriteAttributeString("Value", "C:\\inetpub\\" + Arguments.ComputeArguments.Name);
                    writer.WriteEndElement();

                    writer.WriteComment("Enter the Site Path Directory starting from the root. ex. \"CMS400developer\" (User If installing to the root \" ).");
                    writer.WriteStartElement("SitePath");
                    // The value is a single backslash, which the installer comment above describes
                    // as installing at the root.
                    writer.WriteAttributeString("Value", "\\");
                    writer.WriteEndElement();

                    writer.WriteComment("Host value for website");
                    writer.WriteStartElement("Host");
                    writer.WriteAttributeString("Value", Arguments.ComputeArguments.Name);
                    writer.WriteEndElement();

                    writer.WriteComment("Enter the name of the starter site you are installing. Type in the exact name of the startersite located under Program Files\\Jallavik\\cms400v86\\Startersites");
                    writer.WriteStartElement("StarterSite");
                    writer.WriteAttributeString("Value", "CMS400Min");
                    writer.WriteEndElement();

                    writer.WriteComment("Enter the path to where you would like to have your Asset Storage Location");
                    writer.WriteStartElement("AssetStorageLocation");
                    writer.WriteAttributeString("Value", @"C:\assetlibrary");
                    writer.WriteEndElement();

                    writer.WriteComment("PCI Compliance Please enter true or false");
                    writer.WriteStartElement("PCICompliance");
                    writer.WriteAttributeString("Value", "false");
                    writer.WriteEndElement();

                    writer.WriteComment("Jallavik Diagnostics Please enter true or false");
                    writer.WriteStartElement("Diagnostics");
                    writer.WriteAttributeString("Value", "false");
                    writer.WriteEndElement();

                    writer.WriteComment("Install a database for your site? (True or False) If true then enter the database name");
                    writer.WriteStartElement("CreateDB");
                    writer.WriteAttributeString("Value", "false");
                    writer.WriteEndElement();

                    writer.WriteComment("Database name");
                    writer.WriteStartElement("DatabaseName");
                    // The database values come straight from DatabaseArguments. During Deploy,
                    // EndPoint may have just been filled in by the server polling loop.
                    writer.WriteAttributeString("Value", Arguments.DatabaseArguments.DatabaseName);
                    writer.WriteEndElement();

                    writer.WriteComment("SQL Server DB Setup");
                    writer.WriteComment("Enter your database server name and a username and password that can connect to the database.");
                    writer.WriteComment("If using trusted connection then leave the following blank");

                    writer.WriteStartElement("DBServer");
                    // If no new server was created, this is whatever endpoint the caller supplied.
                    // The code does not check it here.
                    writer.WriteAttributeString("Value", Arguments.DatabaseArguments.EndPoint);
                    writer.WriteEndElement();

                    writer.WriteStartElement("Username");
                    writer.WriteAttributeString("Value", Arguments.DatabaseArguments.MasterUsername);
                    writer.WriteEndElement();

                    writer.WriteStartElement("Password");
                    writer.WriteAttributeString("Value", Arguments.DatabaseArguments.MasterUserPassword);
                    writer.WriteEndElement();

                    writer.WriteComment("Used for qa startersite only");
                    writer.WriteStartElement("LoadTest");
                    writer.WriteAttributeString("Value", "false");
                    writer.WriteEndElement();

                    writer.WriteComment("Display finish dialog (true or false)");
                    writer.WriteStartElement("FinishDlg");
                    writer.WriteAttributeString("Value", "false");
                    writer.WriteEndElement();

                    writer.WriteComment("If you wish to launch another application at the end of the install please enter the fully qualified path below");
                    writer.WriteStartElement("LaunchApp");
                    writer.WriteAttributeString("Value", "");
                    writer.WriteEndElement();

                    // The Aws block holds the site and common bucket names, the access and secret
                    // keys, the instance count, the region and the stack name. All of them are
                    // written as element text rather than Value attributes.
                    writer.WriteStartElement("Aws");

                    writer.WriteElementString("BucketName", Arguments.StorageArguments.BucketName);
                    writer.WriteElementString("CommonBucketName", _serviceArguments.CommonBucketName);
                    writer.WriteElementString("AccessKey", Arguments.AccessKey);
                    writer.WriteElementString("SecretKey", Arguments.SecretKey);
                    // InstanceCount is written as plain decimal text, for example 2.
                    writer.WriteElementString("InstanceCount", Arguments.ComputeArguments.InstanceCount.ToString());
                    // The location is compared lower-cased, so "No Preference" in any letter case
                    // becomes an empty Region. Any other value is written lower-cased, so
                    // US-East-1 becomes us-east-1.
                    string location = Arguments.ComputeArguments.Location.ToLower() == "no preference" ? "" : Arguments.ComputeArguments.Location.ToLower();

                    writer.WriteElementString("Region", location);
                    writer.WriteElementString("StackName", Arguments.ComputeArguments.Name);

                    writer.WriteEndElement();

                    // WriteEndDocument closes the still-open Site and Install elements. Flush then
                    // pushes the writer's buffer into memoryStream. Both must run before the
                    // upload, or the stream would hold an unfinished document.
                    writer.WriteEndDocument();

                    writer.Flush();

                    // The upload stays inside both using blocks. Once the writer is disposed, the
                    // memory stream underneath it is closed too.
                    commonBucketManager.UploadStream("install.xml", memoryStream, Arguments.ComputeArguments.Name, Arguments.ComputeArguments.Name, true);
                }
            }
        }

        /// <summary>
        /// Forwards progress from the database wrapper as this object's own progress event. It is
        /// attached only for the duration of PopulateMinDatabase.
        /// </summary>
        private void db_ProgressChanged(object sender, CloudCommandProgressEventArgs e)
        {
            OnProgressChanged(e);
        }

        /// <summary>
        /// Forwards progress from the compute wrapper in the same way. It is attached only around
        /// CreateKeyPair.
        /// </summary>
        private void compute_ProgressChanged(object sender, CloudCommandProgressEventArgs e)
        {
            OnProgressChanged(e);
        }

        /// <summary>
        /// Builds a one-entry list with the CDN flag and the compute name, used both as site name
        /// and as stack name. It serializes the list and uploads it as hostedsiteconfiguration.xml
        /// under that stack name.
        /// </summary>
        private void GenerateAndUploadSiteConfigurationXML()
        {
            try
            {
                List<HostedSiteConfiguration> items = new List<HostedSiteConfiguration>();

                HostedSiteConfiguration item1 = new HostedSiteConfiguration() { EnableCDN = Arguments.CDNArguments.EnableCDN, SiteName = Arguments.ComputeArguments.Name, StackName = Arguments.ComputeArguments.Name };
                
                items.Add(item1);

                // The list is serialized as a whole, so the uploaded document describes a
                // collection even though it holds a single site.
                string data = Jallavik.Cloud.Common.Serializer.Serialize(items);

                commonBucketManager.UploadFileContents("hostedsiteconfiguration.xml", data, item1.StackName, "");
            }
            catch (Exception ex)
            {
                // Any failure is written to the console and swallowed. Deploy and Update carry on
                // as if the upload had worked.
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Builds fresh EC2, S3 and RDS wrappers from the keys and the compute location on every
        /// call and stores the S3 one in the storage field. It then runs the branch for the command
        /// type. Every wait is a Thread.Sleep on the caller's thread, and each polling loop ends
        /// only on its condition or on an exception. Status does nothing.
        /// </summary>
        public void Execute()
        {
            // Receives the site address that GetStackStatus reports while Deploy and Destroy poll.
            string webSiteAddress = string.Empty;

            Compute ec2 = new Compute(Arguments.AccessKey, Arguments.SecretKey, Arguments.ComputeArguments.Location);
            storage = new S3Manager(Arguments.AccessKey, Arguments.SecretKey);

            Database rds = new Database(Arguments.AccessKey, Arguments.SecretKey, Arguments.ComputeArguments.Location);

            switch (_cloudCommandType)
            {
                #region Deploy
                case CloudCommandType.Deploy:
                    {
                        try
                        {
                            // Creating a server is optional. When it is skipped,
                            // DatabaseArguments.EndPoint must already name the server that the min
                            // database is populated on and that the installer XML points to.
                            if (Arguments.DatabaseArguments.CreateServer)
                            {
                                RaiseFormatedMessage("Creating database server started, can take up to 20 minutes or more...");

                                rds.CreateDbInstance(Arguments);

                                // A fixed 20 minute wait comes before the first poll, so this path
                                // alone takes at least 21 minutes.
                                Thread.Sleep(new TimeSpan(0, 20, 0));

                                DBInstance instance = new DBInstance();

                                // Polls once a minute. The loop continues only while the endpoint
                                // is still empty and the status is not "available" in any case. As
                                // soon as either one changes, the loop ends.
                                do
                                {
                                    Thread.Sleep(new TimeSpan(0, 1, 0));
                                    instance = rds.GetDbInstance(Arguments.DatabaseArguments.DBInstanceIdentifier);

                                    if (instance != null && instance.Endpoint != null)
                                    {
                                        // The endpoint is copied into the shared arguments as soon
                                        // as it appears, so later steps and the install XML see
                                        // the new server.
                                        Arguments.DatabaseArguments.EndPoint = instance.Endpoint.Address;
                                    }
                                }
                                while (string.IsNullOrEmpty(Arguments.DatabaseArguments.EndPoint) && instance.DBInstanceStatus.ToLower() != "available");
                                RaiseFormatedMessage("Creating database server completed...");
                            }

                            RaiseFormatedMessage("Creating min database started...");

                            // Database progress reaches listeners only while this handler is
                            // attached. Removing it with a new delegate instance works because
                            // delegates compare equal by target and method.
                            rds.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(db_ProgressChanged);

                            rds.PopulateMinDatabase(Arguments);

                            rds.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(db_ProgressChanged);

                            RaiseFormatedMessage("Creating min database completed...");


                            // Key pair creation is optional. Destroy deletes the key pair only
                            // under this same flag.
                            if (Arguments.ComputeArguments.CreateKeyPair)
                            {
                                RaiseFormatedMessage("Creating keypair {0} started...", Arguments.ComputeArguments.KeyPair.KeyName);

                                ec2.ProgressChanged += new EventHandler<CloudCommandProgressEventArgs>(compute_ProgressChanged);

                                ec2.CreateKeyPair(Arguments);

                                ec2.ProgressChanged -= new EventHandler<CloudCommandProgressEventArgs>(compute_ProgressChanged);

                                RaiseFormatedMessage("Creating keypair {0} completed...", Arguments.ComputeArguments.KeyPair.KeyName);
                            }

                            // The common bucket is created only when it is missing. An existing
                            // one is left untouched and only logged.
                            if (!commonBucketManager.DoesExist())
                            {
                                commonBucketManager.Create();
                            }
                            else
                            {
                                Jallavik.FileSync.Common.ConsoleWriter.WriteLine(string.Format("Skipping creating common bucket since it alreadys exists : {0}", commonBucketManager.GenerateBucketName()));
                            }

                            RaiseFormatedMessage("Creating site bucket {0} in region {1} started...", Arguments.StorageArguments.BucketName, Arguments.ComputeArguments.Location);
                            // The site bucket is put in the compute location, the same region
                            // given to the tokens and the EC2 wrapper.
                            storage.PutBucketInRegion(Arguments.StorageArguments.BucketName, Arguments.ComputeArguments.Location);
                            RaiseFormatedMessage("Creating site bucket {0} in region {1} completed...", Arguments.StorageArguments.BucketName, Arguments.ComputeArguments.Location);
                            

                            RaiseFormatedMessage("Creating and uploading Jallavik installation config started...");
                            // This runs after the database steps, so the DBServer value it writes
                            // is the final endpoint.
                            GenerateAndUploadInstallXml();
                            RaiseFormatedMessage("Creating and uploading Jallavik installation config completed...");

                            RaiseFormatedMessage("Creating and uploading Jallavik site installation config started...");
                            GenerateAndUploadSiteConfigurationXML();
                            RaiseFormatedMessage("Creating and uploading Jallavik site installation config completed...");

                            RaiseFormatedMessage("Uploading onpremise sync certificates Started...");
                            // Throws unless exactly three client and three server certificate
                            // files are found. The outer catch reports and rethrows, so
                            // CreateStack is never reached.
                            UploadSyncCertificates();
                            RaiseFormatedMessage("Uploading onpremise sync certificates completed...");

                            RaiseFormatedMessage("Creating and uploading Amazon configuration file started...");

                            // When CreateStack returns false, the rest of this branch is skipped
                            // without an error or a completion message.
                            if (ec2.CreateStack(CloudServiceArguments))
                            {
                                RaiseFormatedMessage("Creating and uploading Amazon configuration file completed...");

                                StackEvents currentEvent = new StackEvents();
                                List<StackEvents> progressEvent = new List<StackEvents>();

                                // Each pass fetches the stack's CREATE_IN_PROGRESS events, reports
                                // the unseen ones, then sleeps a minute. The loop ends once any
                                // recorded event's logical resource ID contains the wait-condition
                                // name checked below.
                                do
                                {
                                    List<StackEvents> tempEvent = ec2.GetStackEvents(Arguments.ComputeArguments.Name, StackStatus.CREATE_IN_PROGRESS);

                                    foreach (StackEvents events in tempEvent)
                                    {
                                        // progressEvent keeps every event ID already handled, so
                                        // an event returned again on a later poll is reported only
                                        // once.
                                        if (!progressEvent.Exists(x => x.EventId == events.EventId))
                                        {
                                            // The event ID is split on hyphens; the first part is
                                            // taken as the resource name and the second as the
                                            // status. For Web-CREATE_COMPLETE-01 the parts are
                                            // Web, CREATE_COMPLETE and 01, giving "Creating Web
                                            // completed...". IDs with fewer than three parts are
                                            // recorded without a message.
                                            string[] eventValue = events.EventId.Split('-');
                                            if (eventValue.Length > 2)
                                            {
                                                switch (eventValue[1])
                                                {
                                                    case "CREATE_COMPLETE":
                                                        RaiseFormatedMessage("Creating {0} completed...", eventValue[0]);
                                                        break;
                                                    case "CREATE_IN_PROGRESS":
                                                        RaiseFormatedMessage("Creating {0} started...", eventValue[0]);
                                                        break;
                                                    case "CREATE_FAILED":
                                                        RaiseFormatedMessage("Creating {0} failed...", eventValue[0]);
                                                        // A failed resource throws with its logical resource
                                                        // ID as the message. The outer catch turns that into
                                                        // "Error: ..." and rethrows, so polling stops at the
                                                        // first failure.
                                                        throw new Exception(events.LogicalResourceId);
                                                }
                                            }

                                            progressEvent.Add(events);
                                        }
                                    }


                                    // The sleep comes after processing, so the first batch of
                                    // events is read right after the stack is created.
                                    Thread.Sleep(new TimeSpan(0, 1, 0));
                                } while (!progressEvent.Exists(x => x.LogicalResourceId.Contains("JallavikWaitCondition")));


                                RaiseFormatedMessage("Installing Jallavik on EC2 instances started...");

                                // Once the wait condition appears, another fixed 20 minute wait
                                // precedes the status polling.
                                Thread.Sleep(new TimeSpan(0, 20, 0));
                                StackStatus status;

                                // Polls the stack status every minute and reports it, along with
                                // any site address, until CREATE_COMPLETE. CREATE_FAILED throws at
                                // once; any other status just keeps the loop running.
                                do
                                {
                                    Thread.Sleep(new TimeSpan(0, 1, 0));
                                    status = ec2.GetStackStatus(Arguments.ComputeArguments.Name, out webSiteAddress);

                                    if (status == StackStatus.CREATE_FAILED)
                                    {
                                        throw new Exception("An error occured during the deployment. Please check stack events in amazon console");
                                    }

                                    RaiseFormatedMessage("Status check - {0}", status.ToString());

                                    if (!string.IsNullOrEmpty(webSiteAddress))
                                    {
                                        RaiseFormatedMessage("Site Url: {0}", webSiteAddress);
                                    }
                                }
                                while (status != StackStatus.CREATE_COMPLETE);

                                RaiseFormatedMessage("Completed Jallavik Installation on Amazon Cloud...");
                            }
                        }
                        catch (Exception ex)
                        {
                            // Every Deploy failure is reported once as a message and rethrown
                            // unchanged. Nothing created before the failure is removed here.
                            RaiseFormatedMessage("Error: " + ex.Message);
                            throw;
                        }
                        break;
                    #endregion
                    }
                // Destroy handles the DeleteOptions flags one at a time. Most steps log and report
                // a failure but go on to the next flag. Stack event polling is the exception,
                // because it rethrows.
                case CloudCommandType.Destroy:
                    {
                        RaiseFormatedMessage("Deleting jallavik cloud components started...");

                        #region Remove
                        if (CloudServiceArguments.DeleteOptions.HasFlag(DeleteOptions.CloudFormationStack))
                        {
                            try
                            {
                                // A failed delete request is logged and reported but not rethrown,
                                // so the polling below still runs.
                                ec2.DeleteStack(Arguments.ComputeArguments.Name);
                            }
                            catch (Exception ex)
                            {
                                ConsoleWriter.WriteLine(ex);
                                RaiseFormatedMessage("There was a problem deleting the cloud formation stack. Please manually delete via the AWS console.");
                            }

                            StackStatus status;

                            #region ListEvents
                            try
                            {
                                // The status is preset so the variable has a value before the loop
                                // assigns it from GetStackStatus.
                                status = StackStatus.DELETE_IN_PROGRESS;
                                StackEvents currentEvent = new StackEvents();
                                List<StackEvents> progressEvent = new List<StackEvents>();

                                // Polls the status and the DELETE_IN_PROGRESS events once a
                                // minute, reporting new events the same way Deploy does, until the
                                // status reads DELETE_COMPLETED.
                                do
                                {
                                    Thread.Sleep(new TimeSpan(0, 1, 0));
                                    status = ec2.GetStackStatus(Arguments.ComputeArguments.Name, out webSiteAddress);

                                    List<StackEvents> tempEvent = ec2.GetStackEvents(Arguments.ComputeArguments.Name, StackStatus.DELETE_IN_PROGRESS);

                                    foreach (StackEvents events in tempEvent)
                                    {
                                        if (!progressEvent.Exists(x => x.EventId == events.EventId))
                                        {
                                            string[] eventValue = events.EventId.Split('-');
                                            if (eventValue.Length > 2)
                                            {
                                                switch (eventValue[1])
                                                {
                                                    case "DELETE_COMPLETE":
                                                        RaiseFormatedMessage("Deleting {0} completed...", eventValue[0]);
                                                        break;
                                                    case "DELETE_IN_PROGRESS":
                                                        RaiseFormatedMessage("Deleting {0} started...", eventValue[0]);
                                                        break;
                                                    case "DELETE_FAILED":
                                                        RaiseFormatedMessage("Deleting {0} failed...", eventValue[0]);
                                                        throw new Exception(events.LogicalResourceId);
                                                }
                                            }

                                            progressEvent.Add(events);
                                        }
                                    }
                                }
                                while (status != StackStatus.DELETE_COMPLETED);

                            }
                            catch (global::Amazon.CloudFormation.AmazonCloudFormationException ex)
                            {
                                // A CloudFormation error whose message contains "does not exist",
                                // in any letter case, is swallowed and Destroy moves on to the key
                                // pair. Any other CloudFormation error is reported and rethrown.
                                if (!ex.Message.ToLower().Contains("does not exist"))
                                {
                                    ConsoleWriter.WriteLine(ex);
                                    RaiseFormatedMessage("There was a problem deleting the cloud formation stack. Please manually delete via the AWS console.");
                                    throw;
                                }
                            }
                            catch (Exception ex)
                            {
                                ConsoleWriter.WriteLine(ex);
                                RaiseFormatedMessage("There was a problem deleting the cloud formation stack. Please manually delete via the AWS console.");
                                throw;
                            }
                            #endregion

                            #region delete keypair
                            // Key pair deletion sits inside the stack block. It runs only when
                            // both the stack flag and CreateKeyPair are set.
                            if (Arguments.ComputeArguments.CreateKeyPair)
                            {
                                try
                                {
                                    RaiseFormatedMessage("Deleting keypair {0} started...", Arguments.ComputeArguments.KeyPair.KeyName);

                                    ec2.DeleteKeyPair(Arguments.ComputeArguments.KeyPair.KeyName);

                                    RaiseFormatedMessage("Deleting keypair {0} completed...", Arguments.ComputeArguments.KeyPair.KeyName);
                                }
                                catch (Exception ex)
                                {
                                    ConsoleWriter.WriteLine(ex);
                                    RaiseFormatedMessage("There was a problem deleting the keypair. Please manually delete via the AWS console.");
                                }
                            }
                            #endregion
                        }

                        if (CloudServiceArguments.DeleteOptions.HasFlag(DeleteOptions.StorageContainers))
                        {
                            try
                            {
                                RaiseFormatedMessage("Deleting storage containers started...");

                                // Deletes the site bucket first, then asks for this stack's path
                                // in the common bucket.
                                storage.DeleteBucket(Arguments.StorageArguments.BucketName);

                                string common = commonBucketManager.GetCommonBucketPath(false, Arguments.ComputeArguments.Name, "", "", "");

                                // The folder is removed from the common bucket only if that path
                                // comes back non-empty. The common bucket itself is never deleted
                                // here.
                                if (!string.IsNullOrEmpty(common))
                                {
                                    storage.DeleteFolder(commonBucketManager.GenerateBucketName(), common);
                                }

                                RaiseFormatedMessage("Deleting storage containers completed...");
                            }
                            catch (Exception ex)
                            {
                                ConsoleWriter.WriteLine(ex);
                                RaiseFormatedMessage("There was a problem deleting the S3 bucket. Please manually delete via the AWS console.");
                            }
                        }

                        // Deleting the server needs both CreateServer and the server flag.
                        // Otherwise the else branch only drops the site database, and only when
                        // that flag is set. For example, CreateServer false with both flags set
                        // drops just the database.
                        if (Arguments.DatabaseArguments.CreateServer && CloudServiceArguments.DeleteOptions.HasFlag(DeleteOptions.ManagedDatabaseServer))
                        {
                            try
                            {
                                RaiseFormatedMessage("Deleting database server {0} started...", Arguments.DatabaseArguments.DBInstanceIdentifier);

                                rds.DeleteDbInstance(Arguments);

                                RaiseFormatedMessage("Deleting database server {0} completed...", Arguments.DatabaseArguments.DBInstanceIdentifier);
                            }
                            catch (Exception ex)
                            {
                                ConsoleWriter.WriteLine(ex);
                                RaiseFormatedMessage("There was a problem deleting the database server. Please manually delete via the AWS console.");
                            }
                        }
                        else if (CloudServiceArguments.DeleteOptions.HasFlag(DeleteOptions.ManagedSQLDatabase))
                        {
                            try
                            {
                                RaiseFormatedMessage("Deleting database {0} started...", Arguments.DatabaseArguments.DatabaseName);

                                rds.DropDatabase(Arguments);

                                RaiseFormatedMessage("Deleting database {0} completed...", Arguments.DatabaseArguments.DatabaseName);
                            }
                            catch (Exception ex)
                            {
                                ConsoleWriter.WriteLine(ex);
                                RaiseFormatedMessage("There was a problem deleting the database. Please manually delete via the AWS console.");
                            }
                        }

                        RaiseFormatedMessage("Deleting jallavik cloud components completed...");
                        #endregion
                        break;
                    }
                // Reconciles the completed-instance markers with the previous and new instance
                // counts. It re-uploads the config files when instances are added, updates the
                // stack, and then, unless instances were removed, waits for the marker count to
                // reach InstanceCount.
                case CloudCommandType.Update:
                    {
                        RaiseFormatedMessage("Updating web server instances started");

                        // Both paths are this stack's completedinstances location and differ only
                        // in the first argument. listPath is listed in the site bucket, and
                        // addPath is where new markers are written.
                        string listPath = commonBucketManager.GetCommonBucketPath(false, Arguments.ComputeArguments.Name, "", "completedinstances", "");
                        string addPath = commonBucketManager.GetCommonBucketPath(true, Arguments.ComputeArguments.Name, "", "completedinstances", "");
                        S3ObjectResponse response = storage.ListObjects(Arguments.StorageArguments.BucketName, listPath);

                        // The number of markers to keep. It is set only where markers are trimmed
                        // or, when nothing is listed, where markers are written.
                        int outterCheck = 0;

                        #region Update completedinstances
                        RaiseFormatedMessage("Precheck for updating instances started...");
                        if (response != null && response.S3Objects != null)
                        {
                            bool manuallyOverrideCompletedInstances = false;

                            // More markers than previous instances means trimming to
                            // PreviousInstanceCount. Fewer means writing the missing ones: 3
                            // previous with 1 listed writes 2.
                            if (response.S3Objects.Count > Arguments.ComputeArguments.PreviousInstanceCount)
                            {
                                outterCheck = Arguments.ComputeArguments.PreviousInstanceCount;
                                //Istances were deleted from a previous update couldn't happen without destroy, but script is missing the number of instances
                                manuallyOverrideCompletedInstances = true;
                            }
                            else if (response.S3Objects.Count < Arguments.ComputeArguments.PreviousInstanceCount)
                            {
                                for (int i = 0; i < Arguments.ComputeArguments.PreviousInstanceCount-response.S3Objects.Count; i++)
                                {
                                    //Using prechecker and instances were manually destoryed from console.
                                    PutCompletedMarker(addPath);
                                }
                            }
                            
                            // A shrink overrides the trim target. With 3 previous, 2 requested and
                            // 5 listed, outterCheck becomes 3 and then 2, and the loop below trims
                            // the markers to 2.
                            if (Arguments.ComputeArguments.PreviousInstanceCount > Arguments.ComputeArguments.InstanceCount)
                            {
                                outterCheck = Arguments.ComputeArguments.InstanceCount;
                                manuallyOverrideCompletedInstances = true;
                            }

                            //When there were instances manually destoryed from console.
                            if(manuallyOverrideCompletedInstances)
                            {
                                // Deletes the first listed marker and lists again, repeating until
                                // no more than outterCheck remain.
                                response = storage.ListObjects(Arguments.StorageArguments.BucketName, listPath);
                                while (response.S3Objects.Count > outterCheck)
                                {
                                    storage.DeleteObject(response.S3Objects[0].BucketName, response.S3Objects[0].Key);
                                    response = storage.ListObjects(Arguments.StorageArguments.BucketName, listPath);
                                }
                            }
                        }
                        else
                        {
                            //Don't have to check for deleted counts since the completedinstances folder doesn't exist
                            //It's either another first deploy, or user has manually deleted completedinstances folder.

                            outterCheck = Arguments.ComputeArguments.PreviousInstanceCount > Arguments.ComputeArguments.InstanceCount ? Arguments.ComputeArguments.InstanceCount : Arguments.ComputeArguments.PreviousInstanceCount;

                            // With no listing, this writes the smaller of the two counts. With 2
                            // previous and 5 requested, it writes 2, so the wait at the end needs
                            // 3 more markers to reach 5.
                            for (int i = 0; i < outterCheck; i++)
                            {
                                PutCompletedMarker(addPath);
                            }
                        }
                        #endregion

                        RaiseFormatedMessage("Prechecking for updating instances completed...");

                        #region Install/Update configuration and site installation files
                        //When there were added Instances
                        if (Arguments.ComputeArguments.PreviousInstanceCount < Arguments.ComputeArguments.InstanceCount)
                        {
                            RaiseFormatedMessage("Updating and uploading Jallavik installation config started...");
                            GenerateAndUploadInstallXml();
                            RaiseFormatedMessage("Updating and uploading Jallavik installation config completed...");

                            RaiseFormatedMessage("Creating and uploading Jallavik site installation config started...");
                            GenerateAndUploadSiteConfigurationXML();
                            RaiseFormatedMessage("Creating and uploading Jallavik site installation config completed...");
                        }
                        #endregion

                        RaiseFormatedMessage("Updating and uploading Amazon configuration file started...");

                        // If UpdateStack returns false, everything below is skipped without an
                        // error, including the URL lookup and the marker wait.
                        if (ec2.UpdateStack(CloudServiceArguments))
                        {
                        RaiseFormatedMessage("Updating and uploading Amazon configuration file completed...");

                        var stackStatus = StackStatus.UPDATE_IN_PROGRESS;
                        var currentEvent = new StackEvents();
                        var progressEvent = new List<StackEvents>();
                        string webSiteUrl;

                        // Same once-a-minute polling as Deploy, ending at UPDATE_COMPLETE. Because
                        // an update can create, change or remove resources, the switch also covers
                        // update, cleanup and delete statuses. Any failed status throws, and
                        // nothing in this branch catches it.
                        do
                        {
                            Thread.Sleep(new TimeSpan(0, 1, 0));
                            stackStatus = ec2.GetStackStatus(Arguments.ComputeArguments.Name, out webSiteUrl);

                            List<StackEvents> temp = ec2.GetStackEvents(Arguments.ComputeArguments.Name, StackStatus.UPDATE_IN_PROGRESS);

                            foreach (StackEvents events in temp)
                            {
                                if (!progressEvent.Exists(x => x.EventId == events.EventId))
                                {
                                    string[] eventValue = events.EventId.Split('-');
                                    if (eventValue.Length > 2)
                                    {
                                        switch (eventValue[1])
                                        {
                                            case "UPDATE_COMPLETE":
                                                RaiseFormatedMessage("Updating {0} completed...", eventValue[0]);
                                                break;
                                            case "UPDATE_IN_PROGRESS":
                                                RaiseFormatedMessage("Updating {0} in progress...", eventValue[0]);
                                                break;
                                            case "UPDATE_FAILED":
                                                RaiseFormatedMessage("Updating {0} failed...", eventValue[0]);
                                                throw new Exception(events.LogicalResourceId);
                                            case "UPDATE_COMPLETE_CLEANUP_IN_PROGRESS":
                                                RaiseFormatedMessage("Update Clean up in progress...");
                                                break;
                                            case "DELETE_COMPLETE":
                                                RaiseFormatedMessage("Deleting {0} completed...", eventValue[0]);
                                                break;
                                            case "DELETE_IN_PROGRESS":
                                                RaiseFormatedMessage("Deleting {0} started...", eventValue[0]);
                                                break;
                                            case "DELETE_FAILED":
                                                RaiseFormatedMessage("Deleting {0} failed...", eventValue[0]);
                                                throw new Exception(events.LogicalResourceId);
                                            case "CREATE_COMPLETE":
                                                RaiseFormatedMessage("Creating {0} completed...", eventValue[0]);
                                                break;
                                            case "CREATE_IN_PROGRESS":
                                                RaiseFormatedMessage("Creating {0} started...", eventValue[0]);
                                                break;
                                            case "CREATE_FAILED":
                                                RaiseFormatedMessage("Creating {0} failed...", eventValue[0]);
                                                throw new Exception(events.LogicalResourceId);
                                        }
                                    }

                                    progressEvent.Add(events);
                                }
                            }
                        }
                        while (stackStatus != StackStatus.UPDATE_COMPLETE);

                        string siteUrl = string.Empty;
                        // One instance is addressed by its public DNS name. Any other count goes
                        // through the load-balanced lookup.
                        if (Arguments.ComputeArguments.InstanceCount == 1)
                        {
                            siteUrl = ec2.GetPublicDnsFromStackName(Arguments.ComputeArguments.Name, Arguments.ComputeArguments.InstanceCount);
                        }
                        else
                        {
                            siteUrl = ec2.GetPublicDnsForLoadBalancedSites(Arguments.ComputeArguments.Name);
                        }

                        RaiseFormatedMessage("Site Url: {0}", siteUrl);

                        //When there were instances removed don't install
                        if (Arguments.ComputeArguments.PreviousInstanceCount > Arguments.ComputeArguments.InstanceCount)
                        {
                            RaiseFormatedMessage("Completed updating web server instances...");
                        }
                        else
                        {
                            RaiseFormatedMessage("Jallavik installation on new amazon cloud instances started...");

                            // A fixed 22 minute wait comes first, then a listing every minute
                            // until the marker count equals InstanceCount. The loop also ends if
                            // the listing or its object list comes back null.
                            Thread.Sleep(new TimeSpan(0, 22, 0));
                            var s3resp = new S3ObjectResponse();

                            do
                            {
                                Thread.Sleep(new TimeSpan(0, 1, 0));
                                s3resp = storage.ListObjects(Arguments.StorageArguments.BucketName, listPath);
                            }
                            while (s3resp != null && s3resp.S3Objects != null && s3resp.S3Objects.Count != Arguments.ComputeArguments.InstanceCount);

                            RaiseFormatedMessage("Jallavik installation on new amazon cloud instances completed...");
                        }
                    }
                        break;
                    }
                case CloudCommandType.Status:
                    {
                        break;
                    }
                // Toggles the site: a running site is stopped and a stopped one is started. Any
                // other status is only reported.
                case CloudCommandType.Halt:
                    {
                        RaiseFormatedMessage("Getting the hosted service status...");

                        InstanceStatus status = ec2.GetHostedServiceStatusFromStack(Arguments.ComputeArguments.Name);

                        RaiseFormatedMessage("Hosted service current status - {0}...", status.ToString());

                        switch (status)
                        {
                            case InstanceStatus.Running:
                                RaiseFormatedMessage("Stopping hosted service started...");

                                ec2.StopSite(Arguments.ComputeArguments.Name);

                                RaiseFormatedMessage("Stopping hosted service completed...");
                                break;
                            case InstanceStatus.Stopped:
                                RaiseFormatedMessage("Starting hosted service started...");

                                ec2.StartSite(Arguments.ComputeArguments.Name);

                                RaiseFormatedMessage("Starting hosted service completed...");
                                break;
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Uploads one completed-instance marker under addPath, named by the host and a new GUID so
        /// that each marker has a key of its own.
        /// </summary>
        private void PutCompletedMarker(string addPath)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                using (StreamWriter sw = new StreamWriter(ms))
                {
                    sw.Write(Dns.GetHostName(), "Completed");
                    sw.Flush();

                    // Rewinds after the flush so the upload reads from the first byte rather than
                    // the end of the stream.
                    ms.Position = 0;

                    // The GUID uses the "N" format, 32 hex digits with no hyphens, giving names
                    // like web01_ followed by those digits and .txt.
                    string name = Dns.GetHostName() + "_" + Guid.NewGuid().ToString("N") + ".txt";

                    // Markers written during the Update precheck carry the host name of the
                    // machine running Execute.
                    storage.PutObject(addPath, name, ms, true);
                }
            }
        }

        /// <summary>
        /// Searches the service folder for files named after this machine's host name followed by
        /// _SyncClient.* and _SyncServer.*, and uploads each one into onpremisecerts under the
        /// stack name. Exactly three of each are required. With 3 client and 2 server files, it
        /// logs both counts and throws CertificateNotFoundException before uploading anything.
        /// </summary>
        private void UploadSyncCertificates()
        {
            string loc = PathInfo.ServiceLocation;

            string[] clientFiles = System.IO.Directory.GetFiles(loc, Dns.GetHostName() + "_SyncClient.*");
            string[] serverFiles = System.IO.Directory.GetFiles(loc, Dns.GetHostName() + "_SyncServer.*");

            if (clientFiles.Length == 3 && serverFiles.Length == 3)
            {
                foreach (string file in clientFiles)
                {
                    commonBucketManager.UploadLocalFile(file, "onpremisecerts", Arguments.ComputeArguments.Name, "");
                }

                foreach (string file in serverFiles)
                {
                    commonBucketManager.UploadLocalFile(file, "onpremisecerts", Arguments.ComputeArguments.Name, "");
                }
            }
            else
            {
                ConsoleWriter.WriteLine(string.Format("The required 6 certificated were not provided. Provided {0} Client and {1} Server", clientFiles.Length, serverFiles.Length));
                throw new CertificateNotFoundException("Please provide valid certificates for your machine");
            }
        }
    }
}

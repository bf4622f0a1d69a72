/*
 * Wraps the RDS client to describe, create and delete database instances, and runs SQL Server
 * scripts against an instance endpoint to create, seed and drop a site database. The constructor
 * normalizes the region, and the lazily built RDSClient property serves every RDS call after that.
 * PopulateMinDatabase creates the database through the master catalog, then runs setup scripts in
 * a fixed order through ExecSqlFile and ExecSql, which splits text at GO lines into batches. Each
 * stage is reported through RaiseFormatedMessage. RDS and SQL errors are rethrown to the caller
 * unchanged.
 */
namespace Jallavik.Cloud.Amazon.Deployment.RDS
{
    using Jallavik.Cloud.Amazon.Deployment;
    using Jallavik.Cloud.Azure;
    using Jallavik.Cloud.Common;
    using global::Amazon;
    using global::Amazon.RDS;
    using global::Amazon.RDS.Model;
    using Microsoft.Win32;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System;
    using System.IO;
    using System.Text;
    using System.Text.RegularExpressions;

    /// <summary>
    /// RaiseFormatedMessage comes from HandleProgressChangeEvent and reports each stage of the
    /// setup methods.
    /// </summary>
    public class Database : HandleProgressChangeEvent
    {
        private string _accessKey = string.Empty;
        private string _secretKey = string.Empty;
        private string _location = string.Empty;
        /// <summary>
        /// Created on the first use of RDSClient and reused for every later call on this object.
        /// </summary>
        private AmazonRDS _rdsClient;

        public Database(string AccessKey, string SecretKey,string Location)
        {
            this._accessKey = AccessKey;
            this._secretKey = SecretKey;

            // Matching ignores case, so "US-West-2" is stored as "us-west-2". A value outside
            // these eight cases leaves _location empty, and a null Location throws here.
            switch (Location.ToLower())
            {
                case "us-east-1":
                    this._location = "us-east-1";
                    break;
                case "us-west-2":
                    this._location = "us-west-2";
                    break;
                case "us-west-1":
                    this._location = "us-west-1";
                    break;
                case "eu-west-1":
                    this._location = "eu-west-1";
                    break;
                case "ap-southeast-1":
                    this._location = "ap-southeast-1";
                    break;
                case "ap-southeast-2":
                    this._location = "ap-southeast-2";
                    break;
                case "ap-northeast-1":
                    this._location = "ap-northeast-1";
                    break;
                case "sa-east-1":
                    this._location = "sa-east-1";
                    break;
            }
        }

        private AmazonRDS RDSClient
        {
            get
            {
                if (_rdsClient == null)
                {
                    // An empty region means no config is passed, so the factory's own defaults
                    // decide which endpoint is used.
                    if (string.IsNullOrEmpty(_location))
                    {
                        this._rdsClient = AWSClientFactory.CreateAmazonRDSClient(this._accessKey, this._secretKey);
                    }
                    else
                    {
                        AmazonRDSConfig config = new AmazonRDSConfig();
                        // The region code becomes part of the RDS service host name.
                        config.ServiceURL = "https://rds." + this._location +  ".amazonaws.com";
                        this._rdsClient = AWSClientFactory.CreateAmazonRDSClient(this._accessKey, this._secretKey, config);
                    }
                }

                return this._rdsClient;
            }
        }

        /// <summary>
        /// Describes one instance by identifier and returns the first converted entry. When the
        /// response lists none, an empty DBInstance with a null Endpoint comes back, not null. RDS
        /// errors propagate, and DBServerValidator relies on this to tell a free identifier from a
        /// taken one.
        /// </summary>
        public DBInstance GetDbInstance(string DbIdentifier)
        {
            DBInstance dbinstance = new DBInstance();

            try
            {
                DescribeDBInstancesResponse response = this.RDSClient.DescribeDBInstances(new DescribeDBInstancesRequest { DBInstanceIdentifier = DbIdentifier });
                if (response != null && response.DescribeDBInstancesResult.DBInstances.Count > 0)
                {
                    dbinstance = ConvertToDbInstance(response.DescribeDBInstancesResult.DBInstances)[0];
                }
            }
            catch (AmazonRDSException)
            {
                throw;
            }

            return dbinstance;
        }

        /// <summary>
        /// Lists all instances the client can see and keeps only those whose class name does not
        /// contain "micro" in any case. For example, db.t1.micro is dropped and db.m1.small is
        /// kept. The result is an empty list, never null, when nothing is found.
        /// </summary>
        public List<DBInstance> GetDBInstances()
        {
            List<DBInstance> dbinstances = new List<DBInstance>();

            try
            {
                DescribeDBInstancesResponse response = this.RDSClient.DescribeDBInstances(new DescribeDBInstancesRequest());
                if (response != null && response.DescribeDBInstancesResult.DBInstances.Count > 0)
                {
                    List<DBInstance> instances = ConvertToDbInstance(response.DescribeDBInstancesResult.DBInstances);
                    if (instances != null && instances.Count > 0)
                    {
                        dbinstances = instances.FindAll(x => (!x.DBInstanceClass.ToLower().Contains("micro")));
                    }
                }
            }
            catch (AmazonRDSException)
            {
                throw;
            }

            return dbinstances;
        }

        /// <summary>
        /// Maps the SDK instance models one to one into this namespace's DTOs, keeping their order.
        /// Nested collections that are null or empty become null rather than empty lists. Absent
        /// subnet groups, endpoints and pending values stay null, so callers must check them.
        /// </summary>
        private List<DBInstance> ConvertToDbInstance(List<global::Amazon.RDS.Model.DBInstance> dbInstances)
        {
            List<DBInstance> dbs = dbInstances.ConvertAll<DBInstance>(x => new DBInstance()
            {
                AllocatedStorage = x.AllocatedStorage,
                AutoMinorVersionUpgrade = x.AutoMinorVersionUpgrade,
                AvailabilityZone = x.AvailabilityZone,
                BackupRetentionPeriod = x.BackupRetentionPeriod,
                DBInstanceClass = x.DBInstanceClass,
                DBInstanceIdentifier = x.DBInstanceIdentifier,
                DBInstanceStatus = x.DBInstanceStatus,
                DBName = x.DBName,
                DBParameterGroups = (x.DBParameterGroups != null && x.DBParameterGroups.Count > 0) ? x.DBParameterGroups.ConvertAll<DBParameterGroupStatus>(dbpg => new DBParameterGroupStatus()
                {
                    DBParameterGroupName = dbpg.DBParameterGroupName,
                    ParameterApplyStatus = dbpg.ParameterApplyStatus
                }) : null,
                DBSecurityGroups = (x.DBSecurityGroups != null && x.DBSecurityGroups.Count > 0) ? x.DBSecurityGroups.ConvertAll<DBSecurityGroupMembership>(dbsg => new DBSecurityGroupMembership()
                {
                    DBSecurityGroupName = dbsg.DBSecurityGroupName,
                    Status = dbsg.Status
                }) : null,
                DBSubnetGroup = (x.DBSubnetGroup != null) ? new DBSubnetGroup()
                {
                    DBSubnetGroupDescription = x.DBSubnetGroup.DBSubnetGroupDescription,
                    DBSubnetGroupName = x.DBSubnetGroup.DBSubnetGroupName,
                    SubnetGroupStatus = x.DBSubnetGroup.SubnetGroupStatus,
                    Subnets = (x.DBSubnetGroup.Subnets != null && x.DBSubnetGroup.Subnets.Count > 0) ? x.DBSubnetGroup.Subnets.ConvertAll<Subnet>(sn => new Subnet()
                    {
                        SubnetAvailabilityZone = new AvailabilityZone() { Name = sn.SubnetAvailabilityZone.Name },
                        SubnetIdentifier = sn.SubnetIdentifier,
                        SubnetStatus = sn.SubnetStatus
                    }) : null,
                    VpcId = x.DBSubnetGroup.VpcId
                } : null,
                Endpoint = (x.Endpoint != null) ? new Endpoint()
                {
                    Address = x.Endpoint.Address,
                    Port = x.Endpoint.Port
                } : null,
                Engine = x.Engine,
                EngineVersion = x.EngineVersion,
                InstanceCreateTime = x.InstanceCreateTime,
                LatestRestorableTime = x.LatestRestorableTime,
                LicenseModel = x.LicenseModel,
                MasterUsername = x.MasterUsername,
                MultiAZ = x.MultiAZ,
                PendingModifiedValues = (x.PendingModifiedValues != null) ? new PendingModifiedValues()
                {
                    AllocatedStorage=x.PendingModifiedValues.AllocatedStorage,
                    BackupRetentionPeriod=x.PendingModifiedValues.BackupRetentionPeriod,
                    DBInstanceClass=x.PendingModifiedValues.DBInstanceClass,
                    EngineVersion=x.PendingModifiedValues.EngineVersion,
                    MasterUserPassword=x.PendingModifiedValues.MasterUserPassword,
                    MultiAZ=x.PendingModifiedValues.MultiAZ,
                    Port=x.PendingModifiedValues.Port
                } : null,
                PreferredBackupWindow = x.PreferredBackupWindow,
                PreferredMaintenanceWindow = x.PreferredMaintenanceWindow,
                ReadReplicaDBInstanceIdentifiers = x.ReadReplicaDBInstanceIdentifiers,
                ReadReplicaSourceDBInstanceIdentifier = x.ReadReplicaSourceDBInstanceIdentifier
            });

            return dbs;
        }

        /// <summary>
        /// Sends a create request built from DatabaseArguments, with the license model fixed to
        /// "license-included". Returns the endpoint address from the response, or an empty string
        /// when the response carries no endpoint. This method does no polling for the instance to
        /// become available.
        /// </summary>
        internal string CreateDbInstance(ServiceArguments args)
        {
            string endpoint = string.Empty;

            try {
                CreateDBInstanceRequest createDBInstanceRequest = new CreateDBInstanceRequest()
                {
                    Engine = args.DatabaseArguments.Engine,
                    EngineVersion = args.DatabaseArguments.EngineVersion,
                    MasterUsername = args.DatabaseArguments.MasterUsername,
                    MasterUserPassword = args.DatabaseArguments.MasterUserPassword,
                    AllocatedStorage = args.DatabaseArguments.AllocatedStorage,
                    DBInstanceIdentifier = args.DatabaseArguments.DBInstanceIdentifier,
                    DBInstanceClass = args.DatabaseArguments.DBInstanceClass,
                    Port = args.DatabaseArguments.Port,
                    LicenseModel=  "license-included"
                };

                CreateDBInstanceResponse instanceResponse = this.RDSClient.CreateDBInstance(createDBInstanceRequest);

                if (instanceResponse != null && instanceResponse.CreateDBInstanceResult != null && instanceResponse.CreateDBInstanceResult.DBInstance != null &&
                    instanceResponse.CreateDBInstanceResult.DBInstance.Endpoint != null)
                {
                    try
                    {
                        endpoint = instanceResponse.CreateDBInstanceResult.DBInstance.Endpoint.Address; 
                    }
                    catch { }
                    
                }
            }
            catch (AmazonRDSException)
            {
                throw;
            }

            return endpoint;
        }

        /// <summary>
        /// Asks RDS to delete the instance by identifier and passes SkipFinalSnapshot through.
        /// Returns true whenever the call does not throw; RDS errors propagate.
        /// </summary>
        internal bool DeleteDbInstance(ServiceArguments args)
        {
            try
            {
                DeleteDBInstanceRequest deleteDBInstanceRequest = new DeleteDBInstanceRequest()
                {
                    DBInstanceIdentifier = args.DatabaseArguments.DBInstanceIdentifier,
                    SkipFinalSnapshot = args.DatabaseArguments.SkipFinalSnapshot
                };

                this.RDSClient.DeleteDBInstance(deleteDBInstanceRequest);
            }
            catch (AmazonRDSException)
            {
                throw;
            }

            return true;
        }

        /// <summary>
        /// Creates the database named in DatabaseArguments on the endpoint, then fills it in a
        /// fixed order: schema scripts, stored procedures, starter data, the license key and
        /// finally the snapshot settings. Any step that throws stops the method, which leaves the
        /// steps after it unrun while the database already exists.
        /// </summary>
        public void PopulateMinDatabase(ServiceArguments Arguments)
        {
            // The install base path is read from the 32-bit registry view, which on a 64-bit OS
            // sits under Wow6432Node.
            string workingPath = "SOFTWARE\\Jallavik\\CMS400\\CurrentBasePath";

            if (System.Environment.Is64BitOperatingSystem)
            {
                workingPath = "SOFTWARE\\Wow6432Node\\Jallavik\\CMS400\\CurrentBasePath";
            }

            RegistryKey hklm = Registry.LocalMachine;
            // OpenSubKey returns null when the key is absent, and the next line then throws
            // NullReferenceException.
            hklm = hklm.OpenSubKey(workingPath);

            // Both folders sit under the same BasePath value: shared setup scripts in the first,
            // starter-site data in the second.
            string scriptFolder = Convert.ToString(hklm.GetValue("BasePath")) + @"\Utilities\SiteSetup\database\";
            string minDataFolder = Convert.ToString(hklm.GetValue("BasePath")) + @"\startersites\cms400min\Setup\database\";

            SqlConnectionStringBuilder csbuilder = new SqlConnectionStringBuilder();
            // EndPoint is used as the data source exactly as given, so any port must already be
            // part of it; DBNameValidator instead appends Endpoint.Port itself.
            csbuilder.DataSource = Arguments.DatabaseArguments.EndPoint;
            csbuilder.InitialCatalog = Arguments.DatabaseArguments.DatabaseName;
            csbuilder.UserID = Arguments.DatabaseArguments.MasterUsername;
            csbuilder.Password = Arguments.DatabaseArguments.MasterUserPassword;
            csbuilder.Pooling = true;

            string connectionString = csbuilder.ToString();

            // The create statement must run against master, because the target database does not
            // exist until it has run.
            csbuilder.InitialCatalog = "master";
            string connectionString2 = csbuilder.ToString();

            RaiseFormatedMessage("Initializing min database {0}...", new[] { Arguments.DatabaseArguments.DatabaseName });

            // Brackets plus EscapeIdentifier keep a name such as a]b intact as [a]]b].
            ExecScript(connectionString2, "create database [" + EscapeIdentifier(Arguments.DatabaseArguments.DatabaseName) + "]");

            RaiseFormatedMessage("Initialized min database {0}...", new[] { Arguments.DatabaseArguments.DatabaseName });

            RaiseFormatedMessage("Executing cms400_schema.sql started...");
            ExecSqlFile(connectionString, scriptFolder + "cms400_schema.sql");
            RaiseFormatedMessage("Executing cms400_schema.sql completed...");

            RaiseFormatedMessage("Executing asm400mssql.sql started...");
            ExecSqlFile(connectionString, scriptFolder + "asm400mssql.sql");
            RaiseFormatedMessage("Executing asm400mssql.sql completed...");

            RaiseFormatedMessage("Executing cms400_storedproc.sql started...");
            ExecSqlFile(connectionString, scriptFolder + "cms400_storedproc.sql");
            RaiseFormatedMessage("Executing cms400_storedproc.sql completed...");

            RaiseFormatedMessage("Executing cms400_data.sql started...");
            ExecSqlFile(connectionString, minDataFolder + "cms400_data.sql");
            RaiseFormatedMessage("Executing cms400_data.sql completed...");

            RaiseFormatedMessage("Updating License Key started...");
            // The key is embedded as a Unicode literal with its single quotes doubled, and since
            // there is no WHERE clause every row of settings receives it.
            ExecScript(connectionString, "update settings set lic_key = N'" + EscapeLiteral(Arguments.ComputeArguments.LicenseKey) + "'");
            RaiseFormatedMessage("Updating License Key completed...");

            RaiseFormatedMessage("Executing Sql Snapshot started...");
            // This runs through ExecSql rather than ExecScript so that the trailing go line of the
            // generated script is split off as a batch separator.
            ExecSql(connectionString, SqlSnapShotScript(Arguments.DatabaseArguments.DatabaseName));
            RaiseFormatedMessage("Executing Sql Snapshot completed...");
        }

        /// <summary>
        /// Drops the named database over a master connection with pooling turned off. The script
        /// separates USE and DROP with GO lines, which ExecSql turns into separate batches on one
        /// connection.
        /// </summary>
        public void DropDatabase(ServiceArguments Arguments)
        {
            try
            {
                SqlConnectionStringBuilder csbuilder = new SqlConnectionStringBuilder();
                csbuilder.DataSource = Arguments.DatabaseArguments.EndPoint;
                csbuilder.UserID = Arguments.DatabaseArguments.MasterUsername;
                csbuilder.Password = Arguments.DatabaseArguments.MasterUserPassword;
                csbuilder.InitialCatalog = "master";
                csbuilder.Pooling = false;

                StringBuilder sql = new StringBuilder();
                sql.AppendLine("USE Master;");
                sql.AppendLine("GO");
                sql.AppendLine("drop database [" + EscapeIdentifier(Arguments.DatabaseArguments.DatabaseName) + "] ");
                sql.AppendLine("GO");
                this.ExecSql(csbuilder.ToString(),sql.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Builds one T-SQL block for the database. It reads the compatibility level and snapshot
        /// settings from sys.databases and raises the level to 90 when it is lower. It switches the
        /// database to single-user with immediate rollback, turns on read-committed snapshot and
        /// snapshot isolation only where they are off, enables Service Broker and returns to
        /// multi-user. The CATCH branch restores multi-user, so a failed step does not leave the
        /// database limited to one session. The name appears both as a bracketed identifier and as
        /// a quoted literal, each escaped for its context.
        /// </summary>
        internal string SqlSnapShotScript(string DatabaseName)
        {
            string identifier = EscapeIdentifier(DatabaseName);
            string literal = EscapeLiteral(DatabaseName);

            StringBuilder script = new StringBuilder();
            script.AppendLine("BEGIN");
            script.AppendLine("  BEGIN TRY");
            script.AppendLine("    declare @rcs int,@si int,@cmptlevel int");
            // AppendFormat adds no line break, so this statement and the next end up on one line
            // separated only by spaces.
            script.AppendFormat("    select @cmptlevel=compatibility_level,@rcs=is_read_committed_snapshot_on,@si=snapshot_isolation_state from sys.databases where name='{0}'", literal);
            script.AppendLine("    if(@cmptlevel<90)");
            script.AppendFormat("        exec sp_dbcmptlevel '{0}',90", literal);
            script.AppendFormat("    ALTER DATABASE [{0}] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", identifier);
            script.AppendLine("    if(@rcs=0)");
            script.AppendFormat("        ALTER DATABASE [{0}] set read_committed_snapshot on", identifier);
            script.AppendLine("    if(@si=0)");
            script.AppendFormat("        ALTER DATABASE [{0}] set allow_snapshot_isolation on", identifier);
            script.AppendFormat("    ALTER DATABASE [{0}] SET ENABLE_BROKER", identifier);
            script.AppendFormat("    ALTER DATABASE [{0}] SET MULTI_USER", identifier);
            script.AppendLine("  END TRY");
            script.AppendLine("  BEGIN CATCH");
            script.AppendFormat("    ALTER DATABASE [{0}] SET MULTI_USER", identifier);
            script.AppendLine("  END CATCH");
            script.AppendLine("END");
            // A lowercase go works as a separator because ExecSql matches GO without regard to
            // case.
            script.AppendLine("go");

            return script.ToString();
        }

        /// <summary>
        /// Doubles each closing bracket so the name can sit inside [ ]; for example, a]b becomes
        /// a]]b. Null is treated as an empty name.
        /// </summary>
        private static string EscapeIdentifier(string name)
        {
            return (name ?? string.Empty).Replace("]", "]]");
        }

        /// <summary>
        /// Doubles each single quote for use inside a '...' literal; for example, it's becomes
        /// it''s. Null becomes an empty string.
        /// </summary>
        private static string EscapeLiteral(string value)
        {
            return (value ?? string.Empty).Replace("'", "''");
        }

        /// <summary>
        /// Sends the whole text as one command with no GO splitting, so it suits single statements.
        /// An empty script skips opening the connection altogether, and the connection and command
        /// are disposed on return or error.
        /// </summary>
        private void ExecScript(string connection, string script)
        {
            using (SqlConnection cn = new SqlConnection(connection))
            {
                using (SqlCommand cmd = cn.CreateCommand())
                {
                    cmd.CommandType = System.Data.CommandType.Text;
                    cmd.Connection = cn;

                    if (script.Length > 0)
                    {
                        cmd.CommandText = script;

                        try
                        {
                            cn.Open();
                            cmd.ExecuteNonQuery();
                        }
                        catch (SqlException)
                        {
                            throw;
                        }
                    }
                }
            }
        }

        private void ExecSqlFile(string connection, string filename)
        {
            string script = string.Empty;
            FileInfo fileInfo = new FileInfo(filename);
            // The whole file is read into memory before any of it runs.
            script = fileInfo.OpenText().ReadToEnd();
            this.ExecSql(connection, script);
        }

        /// <summary>
        /// Splits the script at lines that hold only GO and runs each non-empty piece in order on
        /// one open connection, so session state such as a USE statement carries across batches.
        /// The first batch that fails throws and stops the rest; batches that already ran are not
        /// undone here.
        /// </summary>
        private void ExecSql(string connection, string script)
        {
            try
            {
                // Multiline makes ^ and $ match at every line, so a GO inside a longer line, such
                // as in GOTO or a string, is not treated as a separator.
                Regex regex = new Regex("^\\s*GO\\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase);
                script += "\r\n";
                string[] terms = regex.Split(script);

                using (SqlConnection con = new SqlConnection(connection))
                {
                    con.Open();
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.Connection = con;
                        // 36000 seconds is ten hours allowed for each batch.
                        cmd.CommandTimeout = 36000;
                        foreach (string sql in terms)
                        {
                            // Empty pieces, such as the one after a final GO, are skipped.
                            if (sql.Length > 0)
                            {
                                cmd.CommandText = sql;
                                cmd.CommandType = System.Data.CommandType.Text;
                                try
                                {
                                    cmd.ExecuteNonQuery();
                                }
                                catch (SqlException)
                                {
                                    throw;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}

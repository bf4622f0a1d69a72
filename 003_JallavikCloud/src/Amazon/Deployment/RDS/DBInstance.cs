/*
 * Plain data types that mirror an RDS instance description: the instance with its parameter
 * groups, security groups, subnet group with subnets, endpoint and pending values.
 * Database.ConvertToDbInstance fills them field by field from the SDK models. DBNameValidator and
 * DBServerValidator then consume the result. None of these types holds logic or checks its values.
 */
namespace Jallavik.Cloud.Amazon.Deployment.RDS
{
    using System;
    using System.Collections.Generic;

    public class DBInstance
    {
        public int AllocatedStorage { get; set; }

        public bool AutoMinorVersionUpgrade { get; set; } 

        public string AvailabilityZone { get; set; }

        public int BackupRetentionPeriod { get; set; } 

        /// <summary>
        /// Database.GetDBInstances drops every instance whose class contains "micro" in any case,
        /// for example db.t1.micro.
        /// </summary>
        public string DBInstanceClass { get; set; } 

        public string DBInstanceIdentifier { get; set; } 

        public string DBInstanceStatus { get; set; }

        public string DBName { get; set; } 

        /// <summary>
        /// Null rather than an empty list when RDS reports no parameter groups; DBSecurityGroups
        /// and Subnets follow the same rule.
        /// </summary>
        public List<DBParameterGroupStatus> DBParameterGroups { get; set; } 

        public List<DBSecurityGroupMembership> DBSecurityGroups { get; set; } 

        public DBSubnetGroup DBSubnetGroup { get; set; } 

        /// <summary>
        /// Null when the description has no endpoint; DBNameValidator reads Address and Port from
        /// it, so it must be set there.
        /// </summary>
        public Endpoint Endpoint { get; set; } 

        public string Engine { get; set; } 

        public string EngineVersion { get; set; } 

        public DateTime InstanceCreateTime { get; set; } 

        public DateTime LatestRestorableTime { get; set; } 

        public string LicenseModel { get; set; } 

        public string MasterUsername { get; set; }

        public bool MultiAZ { get; set; } 

        /// <summary>
        /// Null when RDS reports no pending values; when present, all seven of its fields are
        /// copied.
        /// </summary>
        public PendingModifiedValues PendingModifiedValues { get; set; }

        public string PreferredBackupWindow { get; set; }

        public string PreferredMaintenanceWindow { get; set; }

        public List<string> ReadReplicaDBInstanceIdentifiers { get; set; } 

        public string ReadReplicaSourceDBInstanceIdentifier { get; set; } 
    }

    public class DBParameterGroupStatus
    {
        public string DBParameterGroupName { get; set; } 

        public string ParameterApplyStatus { get; set; }
    }

    public class DBSecurityGroupMembership
    {
        public string DBSecurityGroupName { get; set; } 

        public string Status { get; set; }
    }

    public class DBSubnetGroup
    {
        public string DBSubnetGroupDescription { get; set; } 

        public string DBSubnetGroupName { get; set; } 

        public string SubnetGroupStatus { get; set; }
        public List<Subnet> Subnets { get; set; }
        public string VpcId { get; set; }
    }

    public class Subnet
    {
        public AvailabilityZone SubnetAvailabilityZone { get; set; } 

        public string SubnetIdentifier { get; set; } 

        public string SubnetStatus { get; set; }
    }

    public class Endpoint
    {
        public string Address { get; set; } 

        /// <summary>
        /// Joined to Address with a comma to form the SQL Server data source; for example, port
        /// 1433 gives address,1433.
        /// </summary>
        public int Port { get; set; }
    }

    public class AvailabilityZone
    {
        public string Name { get; set; }
    }

    public class PendingModifiedValues
    {
        public int AllocatedStorage { get; set; }

        public int BackupRetentionPeriod { get; set; }
        public string DBInstanceClass { get; set; }
        public string EngineVersion { get; set; }
        public string MasterUserPassword { get; set; }
        public bool MultiAZ { get; set; }
        public int Port { get; set; }
    }
}

namespace Jallavik.Cms.CoreService
{
    using System.Runtime.Serialization;

    /// <summary>
    /// These are the various scopes of content that can be replicated.
    /// </summary>
    [DataContract]
    public enum JallavikDatabaseSyncScope
    {
        /// <summary>
        /// The replication is executed with no scope specified
        /// </summary>
        [EnumMember]
        UnSpecified,

        /// <summary>
        /// The Jallavik CMS database scope.
        /// Includes:
        /// - appsetting
        /// - collection*
        /// - collectiondata
        /// - contentdependency
        /// - contentlanguages
        /// - content_languages
        /// - contentreview
        /// - contentreviewer
        /// - contentxref
        /// - Enhanced Metadata Definition*
        /// - Enhanced Metadata Definition Association*
        /// - files
        /// - groupmemberdata
        /// - groupdata
        /// - license
        /// - lkupcontentreviewerlockstate
        /// - LocationAuthorization*
        /// - multilingualsearchconfig
        /// - PackageDefinition*
        /// - permissionsdata
        /// - Personalization*
        /// - Personalization Set*
        /// - RedirectionRuleData
        /// - siteprefixconfiguration*
        /// - syncsnapshot
        /// - taggeditem
        /// - tags
        /// - TimedContent*
        /// - UserDefinedListAssociation*
        /// - UserDefinedListData*
        /// - UserDefinedListItem*
        /// - users
        /// * = not present in the cms400staging schema
        /// </summary>
        [EnumMember]
        Jallavik,

        /// <summary>
        /// The Jallavik Workflow database scope.
        /// Includes tables containing the word 'workflow' in their names except
        /// for those in the 'Other' scope (374ModDocreview, 374ModDocreviewmembershipdata,
        /// 374ModDocreviewstatedata, 374ModDocStatename, and contentreviewmembershipdata).
        /// Includes:
        /// - jallavik_workflow
        /// - workflow_activities_alert
        /// - workflow_activities_approval*
        /// - workflow_activities_data*
        /// - workflow_activities_decision
        /// - workflow_activities_decisiondepart
        /// - workflow_activities_delay
        /// - workflow_activities_email
        /// - workflow_activities_escalation*
        /// - workflow_activities_move
        /// - workflow_instance_data
        /// - workflow_postdate*
        /// - workflow_waiting
        /// * = not present in the cms400staging schema
        /// </summary>
        [EnumMember]
        Workflow,

        /// <summary>
        /// The Jallavik Custom database scope.
        /// Includes:
        /// - Custom database objects, tables, views, triggers, and procedures prefixed
        /// with the word 'custom'
        /// </summary>
        [EnumMember]
        Custom,

        /// <summary>
        /// The Jallavik History database scope.
        /// Includes tables prefixed with the word 'history'
        /// </summary>
        [EnumMember]
        History,

        /// <summary>
        /// The ASP.NET database scope.
        /// Includes the tables that specifically relate to ASP.NET:
        /// - aspnet_Applications
        /// - aspnet_Membership
        /// - aspnet_Paths
        /// - aspnet_PersonalizationAllUsers
        /// - aspnet_PersonalizationPerUser
        /// - aspnet_Profile
        /// - aspnet_Roles
        /// - aspnet_SchemaVersions
        /// - aspnet_Setverupgradestatus
        /// - aspnet_Upgrade
        /// - aspnet_Users
        /// - aspnet_UsersInRoles
        /// - aspnet_WebEvent_Events
        /// </summary>
        [EnumMember]
        AspNet,

        /// <summary>
        /// The content search database scope.
        /// Includes tables prefixed with the word 'search' plus the'__Mindserver'
        /// table and the DF_search_envalue default constraint.
        /// Includes:
        /// - DF_search_envalue
        /// - __Mindserver
        /// - search_ignoredfolders
        /// - search_index
        /// - search_pendingfileupdates
        /// - search_reindexrequests
        /// - search_scheduler*
        /// - search_search_indexer*
        /// - search_tags
        /// - search_taxonomycontentdata
        /// - search_tree
        /// - search_userprofile
        /// * = not present in the cms400staging schema
        /// </summary>
        [EnumMember]
        Search,

        /// <summary>
        /// The notification database scope.
        /// Includes tables prefixed with the word 'notification'
        /// </summary>
        [EnumMember]
        Notification,

        /// <summary>
        /// The content data database scope
        /// </summary>
        [EnumMember]
        Content,

        /// <summary>
        /// The packaging definition database scope
        /// </summary>
        [EnumMember]
        PackageDefinition,

        /// <summary>
        /// The folders database scope
        /// </summary>
        [EnumMember]
        Folder,

        /// <summary>
        /// The forum database scope
        /// </summary>
        [EnumMember]
        UserGeneratedContent,

        /// <summary>
        /// The users database scope
        /// </summary>
        [EnumMember]
        Users,

        /// <summary>
        /// The groups database scope
        /// </summary>
        [EnumMember]
        Groups,

        /// <summary>
        /// The taxonomy database scope
        /// </summary>
        [EnumMember]
        Taxonomy,

        /// <summary>
        /// The menu database scope
        /// </summary>
        [EnumMember]
        Menu,

        /// <summary>
        /// The content collections database scope
        /// </summary>
        [EnumMember]
        Collections,

        /// <summary>
        /// The virtual scope of the web site's user generated content
        /// </summary>
        [EnumMember]
        WebUGCVirtual
    }
}

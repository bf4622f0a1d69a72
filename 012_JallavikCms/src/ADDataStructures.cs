using System;

namespace Jallavik.Cms
{
  /// <summary>
  /// ADDEsync user data structure
  /// </summary>
  [Serializable()]
  public class AdDeSyncUserData
  {
    private long m_intUserId = 0;
    /// <summary>
    /// Jallavik user id
    /// </summary>
    public long UserId
    {
      get
      {
        return m_intUserId;
      }
      set
      {
        m_intUserId = value;
      }
    }

    private string m_strOldUserName = "";
    /// <summary>
    /// The name of the user being de-sychronized from the active directory
    /// </summary>
    public string OldUserName
    {
      get
      {
        return m_strOldUserName;
      }
      set
      {
        m_strOldUserName = value;
      }
    }

    private string m_strOldUserDomain = "";
    /// <summary>
    /// The domain of the user being de-synchronized 
    /// </summary>
    public string OldUserDomain
    {
      get
      {
        return m_strOldUserDomain;
      }
      set
      {
        m_strOldUserDomain = value;
      }
    }

    private string m_strNewUserName = "";
    /// <summary>
    /// The new member Name
    /// </summary>
    public string NewUserName
    {
      get
      {
        return m_strNewUserName;
      }
      set
      {
        m_strNewUserName = value;
      }
    }

    private bool m_bMembershipuser = false;
    /// <summary>
    /// Determines if the user belongs to a membership group
    /// </summary>
    public bool IsMemberShipUser
    {
      get
      {
        return m_bMembershipuser;
      }
      set
      {
        m_bMembershipuser = value;
      }
    }
  }//End Class

  /// <summary>
  /// ADDeSync Group mapping data structure
  /// </summary>
  [Serializable()]
  public class AdDeSyncGroupData
  {
    private long m_intGroupId = 0;
    /// <summary>
    /// Jallavik group id
    /// </summary>
    public long GroupId
    {
      get
      {
        return m_intGroupId;
      }
      set
      {
        m_intGroupId = value;
      }
    }

    private string m_strOldGroupName = "";
    /// <summary>
    /// The name of the group being de-synchronized from the active directory
    /// </summary>
    public string OldGroupName
    {
      get
      {
        return m_strOldGroupName;
      }
      set
      {
        m_strOldGroupName = value;
      }
    }

    private string m_strOldGroupDomain = "";
    /// <summary>
    /// Gets or sets the NT domain from which the group is being de-synchronized.
    /// </summary>
    /// <value>The NT domain name.</value>
    public string OldGroupDomain
    {
      get
      {
        return m_strOldGroupDomain;
      }
      set
      {
        m_strOldGroupDomain = value;
      }
    }

    private string m_strNewGroupName = "";
    /// <summary>
    /// The member Name
    /// </summary>
    public string NewGroupName
    {
      get
      {
        return m_strNewGroupName;
      }
      set
      {
        m_strNewGroupName = value;
      }
    }
  }//End Class

  /// <summary>
  /// Active directory domain object
  /// </summary>
  [Serializable()]
  public class ADDomain
  {
    private long m_idomainid = 0;
    /// <summary>
    /// Unique domain id
    /// </summary>
    public long ID
    {
      get
      {
        return m_idomainid;
      }
      set
      {
        m_idomainid = value;
      }
    }
    private string m_sdomainshortname = "";
    /// <summary>
    /// The domain shortname
    /// </summary>
    public string DomainShortName
    {
      get
      {
        return m_sdomainshortname;
      }
      set
      {
        m_sdomainshortname = value;
      }
    }
    private string m_sdomainpath = "";
    /// <summary>
    /// The LDAP Path
    /// </summary>
    public string DomainPath
    {
      get
      {
        return m_sdomainpath;
      }
      set
      {
        m_sdomainpath = value;
      }
    }
    private string m_sdomaindns = "";
    /// <summary>
    /// The domain dns name
    /// </summary>
    public string DomainDNS
    {
      get
      {
        return m_sdomaindns;
      }
      set
      {
        m_sdomaindns = value;
      }
    }
    private string m_snetbios = "";
    /// <summary>
    /// The domain NETBIOS name
    /// </summary>
    public string NetBIOS
    {
      get
      {
        return m_snetbios;
      }
      set
      {
        m_snetbios = value;
      }
    }
    private string m_susername = "";
    /// <summary>
    /// AD administration username
    /// </summary>
    public string Username
    {
      get
      {
        return m_susername;
      }
      set
      {
        m_susername = value;
      }
    }
    private string m_spassword = "";
    /// <summary>
    /// AD administrator password
    /// </summary>
    public string Password
    {
      get
      {
        return m_spassword;
      }
      set
      {
        m_spassword = value;
      }
    }
    private string m_sserverIP = "";
    /// <summary>
    /// AD server IP address
    /// </summary>
    public string ServerIP
    {
      get
      {
        return m_sserverIP;
      }
      set
      {
        m_sserverIP = value;
      }
    }
    private bool m_bExists = false;
    /// <summary>
    /// Indicates if the domain was found in the active directory server
    /// </summary>
    public bool Exists
    {
      get
      {
        return m_bExists;
      }
      set
      {
        m_bExists = value;
      }
    }
  }//End class

  /// <summary>
  /// Jallavik 2 AD attribute mapping object
  /// </summary>
  [Serializable()]
  public class AdMappingData
  {
    private string m_strCmsName = "";
    /// <summary>
    /// Jallavik 2 attribute name
    /// </summary>
    public string CmsName
    {
      get
      {
        return m_strCmsName;
      }
      set
      {
        m_strCmsName = value;
      }
    }
    private string m_strAdName = "";
    /// <summary>
    /// AD name
    /// </summary>
    public string AdName
    {
      get
      {
        return m_strAdName;
      }
      set
      {
        m_strAdName = value;
      }
    }

    private bool m_bEditable = false;
    /// <summary>
    /// Determines if field should be editable
    /// </summary>
    public bool Editable
    {
      get
      {
        return m_bEditable;
      }
      set
      {
        m_bEditable = value;
      }
    }
  }

  /// <summary>
  /// Holds AD synchronization parameters
  /// </summary>
  [Serializable()]
  public class AdSyncData
  {
    private bool m_bSyncUsers = false;
    /// <summary>
    /// Synchronize users
    /// </summary>
    public bool SyncUsers
    {
      get
      {
        return m_bSyncUsers;
      }
      set
      {
        m_bSyncUsers = value;
      }
    }

    private bool m_DeSynchUsers = false;
    /// <summary>
    /// Определяет нужно ли растинхронизовать пользователей
    /// </summary>
    public bool DeSyncUsers
    {
      get
      {
        return m_DeSynchUsers;
      }
      set
      {
        m_DeSynchUsers = value;
      }
    }

    private bool m_bSyncRelationships = false;
    /// <summary>
    /// Synchronize User and group relationships
    /// </summary>
    public bool SyncRelationships
    {
      get
      {
        return m_bSyncRelationships;
      }
      set
      {
        m_bSyncRelationships = value;
      }
    }
    private bool m_bSyncGroups = false;
    /// <summary>
    /// Synchronize groups
    /// </summary>
    public bool SyncGroups
    {
      get
      {
        return m_bSyncGroups;
      }
      set
      {
        m_bSyncGroups = value;
      }
    }

    private bool m_bDeSyncGroups = false;
    /// <summary>
    /// Определяет нужно ли растинхронизовать группы
    /// </summary>
    public bool DeSyncGroups
    {
      get
      {
        return m_bDeSyncGroups;
      }
      set
      {
        m_bDeSyncGroups = value;
      }
    }

  }

  //old fashioned approvals
  /// <summary>
  /// Base class that defines approval data
  /// </summary>
  [Serializable]
  public class ApprovalData
  {

    private long m_intId = 0;
    /// <summary>
    /// Holds unique user id
    /// </summary>
    public long UserId
    {
      get
      {
        return m_intId;
      }
      set
      {
        m_intId = value;
      }
    }

    private long m_intGroupId = 0;
    /// <summary>
    /// Holds unique group id
    /// </summary>
    public long GroupId
    {
      get
      {
        return m_intGroupId;
      }
      set
      {
        m_intGroupId = value;
      }
    }


    private string m_strName = "";
    /// <summary>
    /// Holds unique user name
    /// </summary>
    public string UserName
    {
      get
      {
        return m_strName;
      }
      set
      {
        m_strName = value;
      }
    }

    protected string m_strGroupName = "";
    /// <summary>
    /// Holds unique GroupName
    /// </summary>
    public string GroupName
    {
      get
      {
        return m_strGroupName;
      }
      set
      {
        m_strGroupName = value;
      }
    }

    private string m_strType = "";
    /// <summary>
    /// Holds type of user.  User|Users Role|Group
    /// </summary>
    public string Type
    {
      get
      {
        return m_strType;
      }
      set
      {
        m_strType = value;
      }
    }

    private string m_strDisplayUserName = "";
    /// <summary>
    /// Holds unique user name
    /// </summary>
    public string DisplayUserName
    {
      get
      {
        return m_strDisplayUserName;
      }
      set
      {
        m_strDisplayUserName = value;
      }
    }
    /// <summary>
    /// Holds unique GroupName
    /// </summary>
    public string DisplayUserGroupName
    {
      get
      {
        return m_strDisplayUserGroupName;
      }
      set
      {
        m_strDisplayUserGroupName = value;
      }
    }
    private string m_strUserDomain = "";
    /// <summary>
    /// Holds user domain
    /// </summary>
    public string UserDomain
    {
      get
      {
        return m_strUserDomain;
      }
      set
      {
        m_strUserDomain = value;
      }
    }
    protected string m_strUserGroupDomain = "";
    /// <summary>
    /// Holds user Group domain
    /// </summary>
    public string UserGroupDomain
    {
      get
      {
        return m_strUserGroupDomain;
      }
      set
      {
        m_strUserGroupDomain = value;
      }
    }

    /// <summary>
    /// Field behind DisplayUserGroupName, declared apart from its property.
    /// </summary>
    private string m_strDisplayUserGroupName = "";

    private bool m_bIsCurrentApprover = false;
    /// <summary>
    /// gets/sets the property that indicates if this user is the current approver.
    /// </summary>
    public bool IsCurrentApprover
    {
      get
      {
        return m_bIsCurrentApprover;
      }
      set
      {
        m_bIsCurrentApprover = value;
      }
    }

    /// <summary>
    /// Opaque holder; callers cast it back to whatever legacy type they stored.
    /// </summary>
    private object m_objLegacyData = null;
    /// <summary>
    /// Returns the legacy data structure, useful if code is still dependent on the legacy data structure.
    /// </summary>
    public object LegacyData
    {
      get
      {
        return m_objLegacyData;
      }
      set
      {
        m_objLegacyData = value;
      }
    }
  }//End Class

  /// <summary>
  /// Class that defines the data structure for user/approval
  /// </summary>
  [Serializable]
  public class ApprovalItemData : ApprovalData
  {
    private int m_intOrder = 0;
    /// <summary>
    /// Gets the approval order
    /// </summary>
    public int ApprovalOrder
    {
      get
      {
        return m_intOrder;
      }
      set
      {
        m_intOrder = value;
      }
    }
    private long m_intContentId = 0;
    /// <summary>
    /// Gets the id of the content.
    /// </summary>
    public long ContentId
    {
      get
      {
        return m_intContentId;
      }
      set
      {
        m_intContentId = value;
      }
    }
    private long m_intFolderId = 0;
    /// <summary>
    /// Gets the id of the folder.
    /// </summary>
    public long FolderId
    {
      get
      {
        return m_intFolderId;
      }
      set
      {
        m_intFolderId = value;
      }
    }
    private int m_intApprovalLanguage = 0;
    /// <summary>
    /// Gets the language of the approval process
    /// </summary>
    public int ApprovalLangauge
    {
      get
      {
        return m_intApprovalLanguage;
      }
      set
      {
        m_intApprovalLanguage = value;
      }
    }
  }//End Class
}

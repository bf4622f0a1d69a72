/*
 * Serializable record of one synchronization run: the profile it belongs to, counts of total,
 * applied and skipped changes, start and end times, and scope details. Every member is a plain
 * get/set property over a private field, with no validation or derived values. The class is
 * declared outside any namespace, so it lives in the global namespace.
 */
using System;


[Serializable]
public class SyncLogData
{
  private long m_intProfileId = 0;

  /// <summary>
  ///  ProfileID(long)
  /// </summary>
  public long ProfileId
  {
    get
    {
      return m_intProfileId;
    }
    set
    {
      m_intProfileId = value;
    }
  }

  private int m_intLogId = 0;

  /// <summary>
  ///  LogId(int)
  /// </summary>
  public int LogId
  {
    get
    {
      return m_intLogId;
    }
    set
    {
      m_intLogId = value;
    }
  }

  private string m_strSyncType = string.Empty;


  /// <summary>
  ///  SyncType(string)
  /// </summary>
  public string SyncType
  {
    get
    {
      return m_strSyncType;
    }
    set
    {
      m_strSyncType = value;
    }
  }

  private string m_strProfileName = string.Empty;

  /// <summary>
  ///  ProfileName(string)
  /// </summary>
  public string ProfileName
  {
    get
    {
      return m_strProfileName;
    }
    set
    {
      m_strProfileName = value;
    }
  }

  /// <summary>
  /// The DateTime fields have no initializer, so SyncDate, SyncStartTime and SyncEndTime read as
  /// DateTime.MinValue until assigned.
  /// </summary>
  private DateTime m_dtSyncDate;

  /// <summary>
  ///  SyncDate(DateTime)
  /// </summary>
  public DateTime SyncDate
  {
    get
    {
      return m_dtSyncDate;
    }
    set
    {
      m_dtSyncDate = value;
    }
  }


  /// <summary>
  /// The three change counters are independent, and nothing here enforces that applied plus skipped
  /// equals the total.
  /// </summary>
  private int m_intTotalChanges = 0;
  public int TotalChanges
  {
    get
    {
      return m_intTotalChanges;
    }
    set
    {
      m_intTotalChanges = value;
    }
  }

  private int m_intAppliedChanges = 0;
  public int AppliedChanges
  {
    get
    {
      return m_intAppliedChanges;
    }
    set
    {
      m_intAppliedChanges = value;
    }
  }

  private int m_intSkippedChanges = 0;
  public int SkippedChanges
  {
    get
    {
      return m_intSkippedChanges;
    }
    set
    {
      m_intSkippedChanges = value;
    }
  }

  private long m_lngUserId = 0;
  public long UserId
  {
    get
    {
      return m_lngUserId;
    }
    set
    {
      m_lngUserId = value;
    }
  }





  private DateTime m_SyncStartTime;
  public DateTime SyncStartTime
  {
    get
    {
      return m_SyncStartTime;
    }
    set
    {
      m_SyncStartTime = value;
    }
  }

  private DateTime m_SyncEndTime;
  public DateTime SyncEndTime
  {
    get
    {
      return m_SyncEndTime;
    }
    set
    {
      m_SyncEndTime = value;
    }
  }

  /// <summary>
  /// Defaults to null, unlike SyncType and ProfileName, which start as string.Empty.
  /// </summary>
  private string m_SyncScopeId;
  public string SyncScopeId
  {
    get
    {
      return m_SyncScopeId;
    }
    set
    {
      m_SyncScopeId = value;
    }
  }

  private int m_SyncScopePosition;
  public int SyncScopePosition
  {
    get
    {
      return m_SyncScopePosition;
    }
    set
    {
      m_SyncScopePosition = value;
    }
  }

  /// <summary>
  /// Stored as a raw int with no mapping defined here, and it defaults to 0.
  /// </summary>
  private int m_SyncDirection;
  public int SyncDirection
  {
    get
    {
      return m_SyncDirection;
    }
    set
    {
      m_SyncDirection = value;
    }
  }


  /// <summary>
  /// Stores the sync scope conflict as a System.Object.
  /// </summary>
  private object m_SyncScopeConflict;
  /// <summary>
  /// Typed as object, so any conflict value can be stored, and callers must cast it back to its
  /// real type.
  /// </summary>
  public object SyncScopeConflict
  {
    get
    {
      return m_SyncScopeConflict;
    }
    set
    {
      m_SyncScopeConflict = value;
    }
  }
}

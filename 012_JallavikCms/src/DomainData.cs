using System;

namespace Jallavik.Cms
{
  /// <summary>
  /// Directory domain description
  /// </summary>
  [Serializable()]
  public class DomainData
  {
    private string m_strShortName = "";
    private string m_strName = "";
    private string m_strPath = "";
    private string m_strNetbiosName = "";

    /// <summary>
    /// The domain name
    /// </summary>
    public string Name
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

    /// <summary>
    /// The domain short name
    /// </summary>
    public string ShortName
    {
      get
      {
        return m_strShortName;
      }
      set
      {
        m_strShortName = value;
      }
    }

    /// <summary>
    /// The domain path
    /// </summary>
    public string Path
    {
      get
      {
        return m_strPath;
      }
      set
      {
        m_strPath = value;
      }
    }

    /// <summary>
    /// The domain NETBIOS name
    /// </summary>
    public string NETBIOSName
    {
      get
      {
        return m_strNetbiosName;
      }
      set
      {
        m_strNetbiosName = value;
      }
    }
  }
}

using System;

namespace Jallavik.Cms
{
  /// <summary>
  /// CalendarEventType
  /// </summary>
  [Serializable]
  public class CalendarEventTypeData
  {
    #region members

    private long m_intID;

    /// <summary>
    /// Event Id
    /// </summary>
    public long id
    {
      get
      {
        return m_intID;
      }
      set
      {
        m_intID = value;
      }
    }

    private string m_strName = "";

    /// <summary>
    /// Event Name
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
    /// Null until assigned.
    /// </summary>
    private LanguageData m_LangData;

    /// <summary>
    /// Event's language
    /// </summary>
    public LanguageData Language
    {
      get
      {
        return m_LangData;
      }
      set
      {
        m_LangData = value;
      }
    }

    private long m_intCalendarID;

    /// <summary>
    /// Calendar Id for which this event type belongs to.
    /// </summary>
    public long CalendarId
    {
      get
      {
        return m_intCalendarID;
      }
      set
      {
        m_intCalendarID = value;
      }
    }
    #endregion
  }
}

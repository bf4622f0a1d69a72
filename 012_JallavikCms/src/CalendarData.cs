using System;

namespace Jallavik.Cms
{

  /// <summary>
  /// Calendar settings record; defaults show weekends, use a 90 by 100 table and retrieve events in
  /// all languages (-1).
  /// </summary>
  [Serializable]
  public class CalendarData
  {
    #region Members
    private long m_intCalendarID;
    private string m_strCalendarTitle = "";
    private string m_strCalendarDescription = "";
    private long m_intRootFolderID;
    private string m_strRootFolderPath = "";
    private bool m_bShowWeekend = true;
    private int m_intTableHeight = 90;
    private int m_intTableWidth = 100;
    private string m_strLocationLabel = "";
    private string m_strStartLabel = "";
    private string m_strEndLabel = "";
    private bool m_bForwardOnly;
    private string m_strEventTypeLabel = "";
    private bool m_bEventTypeAvailable;
    private bool m_bEventTypeRequired;
    /// <summary>
    /// -1 means all languages, so 0 is not the "any language" value.
    /// </summary>
    private int m_intContentLanguage = -1;
    private int m_intLongDescriptionAvailable = 0;
    private string m_strEventTypeInstructions = "";
    private string m_strShowAllEventTypes = "";

    /// <summary>
    /// A set of LanguageData for languages available in this calendar.
    /// </summary>
    private LanguageData[] m_arrAvailableLanguages = null;
    #endregion

    #region Accessors
    /// <summary>
    /// A set of available languages for all Entries in this calendar.
    /// </summary>
    public LanguageData[] AvailableLanguages
    {
      get
      {
        return m_arrAvailableLanguages;
      }
      set
      {
        m_arrAvailableLanguages = value;
      }
    }

    /// <summary>
    /// Returns the ID for the Calendar.
    /// </summary>
    public long CalendarID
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

    /// <summary>
    /// Returns the HTML formatted title of the Calendar.
    /// </summary>
    public string CalendarTitle
    {
      get
      {
        return m_strCalendarTitle;
      }
      set
      {
        m_strCalendarTitle = value;
      }
    }

    /// <summary>
    /// HTML formatted description of the Calendar.
    /// </summary>
    public string CalendarDescription
    {
      get
      {
        return m_strCalendarDescription;
      }
      set
      {
        m_strCalendarDescription = value;
      }
    }

    /// <summary>
    /// The root folder of the Calendar.  Any content entries outside of this folder will not appear in the Calendar.
    /// </summary>
    public long RootFolderID
    {
      get
      {
        return m_intRootFolderID;
      }
      set
      {
        m_intRootFolderID = value;
      }
    }

    /// <summary>
    /// Allows you to set the root folder by folder path.
    /// </summary>
    public string RootFolderPath
    {
      get
      {
        return m_strRootFolderPath;
      }
      set
      {
        m_strRootFolderPath = value;
      }
    }

    /// <summary>
    /// Toggles display of weekends in the Calendar.
    /// </summary>
    public bool ShowWeekend
    {
      get
      {
        return m_bShowWeekend;
      }
      set
      {
        m_bShowWeekend = value;
      }
    }

    /// <summary>
    /// Table cell height of dates in the Calendar.
    /// </summary>
    public int TableHeight
    {
      get
      {
        return m_intTableHeight;
      }
      set
      {
        m_intTableHeight = value;
      }
    }

    /// <summary>
    /// Table width of dates in the Calendar.
    /// </summary>
    public int TableWidth
    {
      get
      {
        return m_intTableWidth;
      }
      set
      {
        m_intTableWidth = value;
      }
    }

    /// <summary>
    /// Label for Event Location
    /// </summary>
    public string LocationLabel
    {
      get
      {
        return m_strLocationLabel;
      }
      set
      {
        m_strLocationLabel = value;
      }
    }

    /// <summary>
    /// Label for Event starting date.
    /// </summary>
    public string StartLabel
    {
      get
      {
        return m_strStartLabel;
      }
      set
      {
        m_strStartLabel = value;
      }
    }

    /// <summary>
    /// Label for Event ending date.
    /// </summary>
    public string EndLabel
    {
      get
      {
        return m_strEndLabel;
      }
      set
      {
        m_strEndLabel = value;
      }
    }

    /// <summary>
    /// Sets whether the calendar can have events in the past (false), or can only accept forward dated events (true).
    /// </summary>
    public bool ForwardOnly
    {
      get
      {
        return m_bForwardOnly;
      }
      set
      {
        m_bForwardOnly = value;
      }
    }

    /// <summary>
    /// Label for Event Type
    /// </summary>
    public string EventTypeLabel
    {
      get
      {
        return m_strEventTypeLabel;
      }
      set
      {
        m_strEventTypeLabel = value;
      }
    }

    /// <summary>
    /// Whether the Event Type field is available.  (false = disabled)
    /// </summary>
    public bool EventTypeAvailable
    {
      get
      {
        return m_bEventTypeAvailable;
      }
      set
      {
        m_bEventTypeAvailable = value;
      }
    }

    /// <summary>
    /// Whether the Event Type is required.  (false = optional)
    /// </summary>
    public bool EventTypeRequired
    {
      get
      {
        return m_bEventTypeRequired;
      }
      set
      {
        m_bEventTypeRequired = value;
      }
    }

    /// <summary>
    /// Id of language for retrieving lang specific events, -1 = all languages
    /// </summary>
    public int ContentLanguage
    {
      get
      {
        return m_intContentLanguage;
      }
      set
      {
        m_intContentLanguage = value;
      }
    }

    /// <summary>
    /// Controls display of the Event description field.  0 = none, 1 = text only, 2 = rich text.
    /// </summary>
    public int LongDescriptionAvailable
    {
      get
      {
        return m_intLongDescriptionAvailable;
      }
      set
      {
        m_intLongDescriptionAvailable = value;
      }
    }
    /// <summary>
    /// Read only formatted text of the Calendar display value.
    /// </summary>
    public string LongDescriptionAvailableText
    {
      get
      {
        // Values outside 0 to 2 fall through to their number as text, e.g. 5 yields "5", so the
        // getter never throws.
        switch (m_intLongDescriptionAvailable)
        {
          case 0:
            return "None";
          case 1:
            return "Text Only";
          case 2:
            return "Rich Text";
          default:
            return m_intLongDescriptionAvailable.ToString();
        }
      }
    }

    /// <summary>
    /// Instructions for Event Type field.
    /// </summary>
    public string EventTypeInstructions
    {
      get
      {
        return m_strEventTypeInstructions;
      }
      set
      {
        m_strEventTypeInstructions = value;
      }
    }
    /// <summary>
    /// Text for link to all event types.
    /// </summary>
    public string ShowAllEventTypes
    {
      get
      {
        return m_strShowAllEventTypes;
      }
      set
      {
        m_strShowAllEventTypes = value;
      }
    }
    #endregion
  }
}

using System;
using System.Xml.Serialization;
 
namespace Jallavik.Cms
{
  /// <summary>
  /// Summary description for commentsdata.
  /// </summary>
  [Serializable()]
  public class CommentData
  {
    private long m_intKeyId = 0;
    /// <summary>
    /// Comment Key
    /// </summary>
    public long CommentKeyId
    {
      get
      {
        return m_intKeyId;
      }
      set
      {
        m_intKeyId = value;
      }
    }
    private long m_intCommentId = 0;
    /// <summary>
    /// Commnet Id
    /// </summary>
    public long CommentId
    {
      get
      {
        return m_intCommentId;
      }
      set
      {
        m_intCommentId = value;
      }
    }
    private long m_intRefId = 0;
    /// <summary>
    /// Refernce commented upon id
    /// </summary>
    public long RefId
    {
      get
      {
        return m_intRefId;
      }
      set
      {
        m_intRefId = value;
      }
    }
    /// <summary>
    /// Zero by default; no language is set until a caller assigns one.
    /// </summary>
    private int m_refLanguage = 0;
    /// <summary>
    /// Language refernce id
    /// </summary>
    public int Language
    {
      get
      {
        return m_refLanguage;
      }
      set
      {
        m_refLanguage = value;
      }
    }
    private string m_strText = "";
    /// <summary>
    /// comment text
    /// </summary>
    public string CommentText
    {
      get
      {
        return m_strText;
      }
      set
      {
        m_strText = value;
      }
    }
    private long m_intUserId = 0;
    /// <summary>
    /// User id of person making comment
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
    private string m_strFirstName = "";
    /// <summary>
    /// User first name of person making comment
    /// </summary>
    public string FirstName
    {
      get
      {
        return m_strFirstName;
      }
      set
      {
        m_strFirstName = value;
      }
    }
    private string m_strLastName = "";
    /// <summary>
    /// User last name of person making comment
    /// </summary>
    public string LastName
    {
      get
      {
        return m_strLastName;
      }
      set
      {
        m_strLastName = value;
      }
    }
    private string m_DateModified = "";
    /// <summary>
    /// Date comment modified
    /// </summary>
    public string DateModified
    {
      get
      {
        return m_DateModified;
      }
      set
      {
        m_DateModified = value;
      }
    }
    private string m_DateCreated = "";
    /// <summary>
    /// Date comment created
    /// </summary>
    public string DateCreated
    {
      get
      {
        return m_DateCreated;
      }
      set
      {
        m_DateCreated = value;
      }
    }
  }
}

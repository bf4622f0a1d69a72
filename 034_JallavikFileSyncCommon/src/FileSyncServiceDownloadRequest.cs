/*
 * Message contracts for downloading a file: the request carries a path, and the reply body is a
 * single Stream that Dispose closes.
 */
using System;
using System.ServiceModel;

namespace Jallavik.FileSync.Common
{
  [Serializable]
  [MessageContract]
  public class FileSyncServiceDownloadInfo : IDisposable
  {
    /// <summary>
    /// The stream is the only body member, which WCF requires for a streamed body.
    /// </summary>
    [MessageBodyMember]
    public System.IO.Stream FileByteStream;

    #region IDisposable Members

    public void Dispose()
    {
      // Null-safe, so disposing a reply that never got a stream does nothing.
      if (FileByteStream != null)
      {
        FileByteStream.Close();
        FileByteStream.Dispose();
      }
    }
    #endregion IDisposable Members
  }

  [Serializable]
  [MessageContract]
  public class FileSyncServiceDownloadRequest
  {
    [MessageBodyMember]
    public string path;
  }
}

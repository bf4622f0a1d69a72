using System;

namespace Jallavik.Cms
{
  /// <summary>
  /// Pairs an asset ID with a file name; both start null.
  /// </summary>
  [Serializable()]
  public class AssetFileData
  {
    private string _assetId;
    private string _fileName;

    /// <summary>
    /// The underlying ID of the asset.
    /// </summary>
    public string AssetId
    {
      get { return _assetId; }
      set { _assetId = value; }
    }

    /// <summary>
    /// The filename of the file.
    /// </summary>
    public string FileName
    {
      get { return _fileName; }
      set { _fileName = value; }
    }
  }
}

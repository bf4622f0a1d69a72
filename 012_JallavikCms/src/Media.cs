using System.Collections.Generic;
namespace Jallavik.Cms
{

  /// <summary>
  /// Represents a media object in Jallavik.
  /// </summary>
  [System.Serializable]
  public abstract class MediaData : IMediaData
  {
    /// <summary>
    /// Gets or sets the file name of the media object.
    /// </summary>
    public string FileName
    {
      get
      {
        return this.fileName;
      }
      set
      {
        this.fileName = value;
      }
    }
    /// <summary>
    /// Gets or sets the file path of the media object.
    /// </summary>
    public string FilePath
    {
      get
      {
        return this.filePath;
      }
      set
      {
        this.filePath = value;
      }
    }
    /// <summary>
    /// The id of the media object.
    /// </summary>
    public long Id
    {
      get
      {
        return this.id;
      }
      set
      {
        this.id = value;
      }
    }
    /// <summary>
    /// Gets or sest the media object's MIME type.
    /// </summary>
    public string MimeType
    {
      get
      {
        return this.mimeType;
      }
      set
      {
        this.mimeType = value;
      }
    }
    /// <summary>
    /// Gets ot sets the sequence of the media object.
    /// </summary>
    public int Sequence
    {
      get
      {
        return this.sequence;
      }
      set
      {
        this.sequence = value;
      }
    }
    /// <summary>
    /// Gets or sets the title of the media object.
    /// </summary>
    public string Title
    {
      get
      {
        return this.title;
      }
      set
      {
        this.title = value;
      }
    }
    /// <summary>
    /// Gets or sets the Alt text for the media object.
    /// </summary>
    public string Alt
    {
      get
      {
        return this.alt;
      }
      set
      {
        this.alt = value;
      }
    }
    /// <summary>
    /// Gets or sets the height of the media object.
    /// </summary>
    public int Height
    {
      get
      {
        return this.height;
      }
      set
      {
        this.height = value;
      }
    }
    /// <summary>
    /// Gets or sets the width of the media object.
    /// </summary>
    public int Width
    {
      get
      {
        return this.width;
      }
      set
      {
        this.width = value;
      }
    }
    private string fileName = "";
    private string filePath = "";
    private long id;
    private string mimeType = "";
    private int sequence;
    private string title = "";
    private string alt = "";
    private int height;
    private int width;
  }

  /// <summary>
  /// Represents a thumbnail object in Jallavik.
  /// </summary>
  [System.Serializable]
  public class ThumbnailData : MediaData, IMediaThumbnailData
  {
    /// <summary>
    /// Gets the height of the thumbnail object.
    /// </summary>
    public new int Height
    {
      get
      {
        return this.height;
      }
      set
      {
        this.height = value;
      }
    }
    /// <summary>
    /// Gets the width of the thumbnail object.
    /// </summary>
    public new int Width
    {
      get
      {
        return this.width;
      }
      set
      {
        this.width = value;
      }
    }
    /// <summary>
    /// Separate from the base class fields of the same name; see the hidden Height and Width above.
    /// </summary>
    private int height;
    private int width;
  }

  /// <summary>
  /// Represents a thumbnail override object in Jallavik.
  /// </summary>
  [System.Serializable]
  public class ThumbnailDefaultData : IMediaThumbnailDefault
  {
    /// <summary>
    /// Gets or sets the ID of the thumbnail override.
    /// </summary>
    public long Id
    {
      get
      {
        return this.id;
      }
      set
      {
        this.id = value;
      }
    }
    /// <summary>
    /// Gets or sets the title of the thumbnail override.
    /// </summary>
    public string Title
    {
      get
      {
        return this.title;
      }
      set
      {
        this.title = value;
      }
    }
    /// <summary>
    /// Gets or sets the MIME type of the thumbnail override.
    /// </summary>
    public string MimeType
    {
      get
      {
        return this.mimeType;
      }
      set
      {
        this.mimeType = value;
      }
    }
    /// <summary>
    /// Gets or sets the custom filename parser for the thumbnail override.
    /// </summary>
    public string FileNameFormat
    {
      get
      {
        return this.fileNameFormat;
      }
      set
      {
        this.fileNameFormat = value;
      }
    }
    /// <summary>
    /// Gets or sets the height of the thumbnail override.
    /// </summary>
    public int Height
    {
      get
      {
        return this.height;
      }
      set
      {
        this.height = value;
      }
    }
    /// <summary>
    /// Gets or sets the width of the thumbnail override.
    /// </summary>
    public int Width
    {
      get
      {
        return this.width;
      }
      set
      {
        this.width = value;
      }
    }

    private long id;
    private string title = "";
    private string mimeType = "";
    private string fileNameFormat = "";
    private int height;
    private int width;

  }

  /// <summary>
  /// Represents an image media object in Jallavik, and can have thumbnails.
  /// </summary>
  [System.Serializable]
  public class ImageMediaData : MediaData
  {
    /// <summary>
    /// Gets or sets the thumbnails of an image.
    /// </summary>
    public List<ThumbnailData> Thumbnails
    {
      get
      {
        return this.thumbnailList;
      }
      set
      {
        this.thumbnailList = value;
      }
    }

    /// <summary>
    /// Gets or sets whether the image is included in a gallery.
    /// </summary>
    public bool IncludedInGallery
    {
      get { return _includedInGallery; }
      set { _includedInGallery = value; }
    }
    /// <summary>
    /// Setting Thumbnails to null replaces this list, so readers cannot assume a non-null value.
    /// </summary>
    private List<ThumbnailData> thumbnailList = new List<ThumbnailData>();
    private bool _includedInGallery = true;
  }

  /// <summary>
  /// Represents a media gallery in Jallavik.
  /// </summary>
  [System.Serializable]
  public class MediaGalleryData : IMediaGallery
  {
    /// <summary>
    /// Gets or sets the id of the parent object of the media gallery.
    /// </summary>
    public long ObjectId
    {
      get
      {
        return this.objectId;
      }
      set
      {
        this.objectId = value;
      }
    }
    /// <summary>
    /// Gets or sets the images in the media gallery.
    /// </summary>
    public List<ImageMediaData> Images
    {
      get
      {
        return this.mediaList;
      }
      set
      {
        this.mediaList = value;
      }
    }
    private long objectId;
    private List<ImageMediaData> mediaList = new List<ImageMediaData>();
  }
}

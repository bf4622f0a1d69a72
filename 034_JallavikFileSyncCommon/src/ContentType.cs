namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Content types as the publishing service tells them apart: an asset is type 3 (the type it
    /// gives an asset it publishes); a folder has a number above every stored type.
    /// </summary>
    public enum ContentType
    {
        Content = 1,
        Forms = 2,
        Asset = 3,
        Folder = 10001
    }
}

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// The content types (ContentData.ContType) the crawler tells apart: HTML forms (2), the asset
    /// types (office documents 101, managed files 102, multimedia 104, images 106, and multimedia of
    /// any upload, 9104 as SearchType.IsMultimedia counts it), discussion topics (1111) and catalog
    /// entries (3333). No file gives numbers for folders, calendars, master pages, site maps and
    /// links; they have their own numbers above every stored type here.
    /// </summary>
    internal enum ContentType
    {
        Forms = 2,
        Documents = 101,
        Files = 102,
        MultimediaMedia = 104,
        Images = 106,
        Forums = 1111,
        Catalog = 3333,
        MultimediaMediaAnyUpload = 9104,
        Folder = 10001,
        Calendar = 10002,
        MasterPage = 10003,
        SiteMap = 10004,
        Links = 10005
    }
}

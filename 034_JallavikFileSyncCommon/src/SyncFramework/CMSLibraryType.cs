namespace Jallavik.Sync.Framework
{
    /// <summary>The kinds of CMS library item, numbered as the CMS stores them (library type).</summary>
    public enum CMSLibraryType
    {
        Images = 1,
        Files = 2
    }
}

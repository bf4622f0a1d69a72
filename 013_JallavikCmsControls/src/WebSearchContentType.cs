namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The content types of the search index's ContentType column, as WebSearch tells its hits
    /// apart. The numbers are the index's (031's SearchConverter restricts by them): HTML content 1,
    /// forms 2, library items 7, managed documents 102, multimedia 104, images 106, discussion
    /// topics 1111, and the content archive's copies at 9000 plus the type. The index has no number
    /// of its own for the other kinds named here; they take numbers no indexed item carries.
    /// </summary>
    internal enum ContentType
    {
        Content = 1,
        Forms = 2,
        Library = 7,
        Managed = 102,
        Media = 104,
        Images = 106,
        Topic = 1111,
        Discussion = 1111,
        ArchiveContent = 9001,
        ArchiveForms = 9002,
        ArchivedMedia = 9104,
        XmlContent = -10,
        ArchiveXmlContent = -11,
        BlogComment = -12,
        CustomForm = -13,
        CustomContent = -14,
        CustomMedia = -15,
        CustomImages = -16
    }
}

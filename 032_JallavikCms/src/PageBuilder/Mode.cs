/*
 * Lists page-builder viewing modes and whether a layout is staged or published.
 */
#region Using
#endregion

namespace Jallavik.Cms.PageBuilder
{
    public enum Mode
    {
        AuthorViewing,
        AnonViewing,
        Editing,
        Preview
    }
    public enum layoutVersion
    {
        Staged,
        Published
    }
}

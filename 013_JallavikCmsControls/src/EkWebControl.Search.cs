namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The list templates the search controls fill their results into (IndexSearch sets them,
    /// Search and WebSearch pick one by the display XSLT named).
    /// </summary>
    public abstract partial class EkWebControl
    {
        protected string _navigationTemplate = string.Empty;
        protected string _teaserTemplate = string.Empty;
        protected string _orderedlistTemplate = string.Empty;
    }
}

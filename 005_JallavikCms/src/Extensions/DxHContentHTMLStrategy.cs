namespace Jallavik.Cms.Extensions
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.DxH.Common.Objects;

    /// <summary>
    /// The site's DxH content strategy (019's "Content" list): published content is handed to the
    /// DxH hub as the event "Content|{id}|{language}_OnPublish.event", with its title and HTML as
    /// the content's object "Content|{id}|{language}", for the connectors its workflows feed.
    /// </summary>
    public class DxHContentHTMLStrategy : ContentStrategy
    {
        public override void OnAfterPublishContent(ContentData contentData, CmsEventArgs eventArgs)
        {
            var content = new ObjectInstance { DefinitionId = string.Format("Content|{0}|{1}", contentData.Id, contentData.LanguageId) };
            content.Values["Title"] = contentData.Title;
            content.Values["Html"] = contentData.Html;
            DxHEvents.Raise(content.DefinitionId + "_OnPublish.event", content);
        }
    }
}

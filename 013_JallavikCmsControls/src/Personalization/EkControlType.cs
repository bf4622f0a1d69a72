/*
 * Internal enumeration of eight control kinds, from Blog through RssAggregator, with implicit
 * values zero through seven.
 */
namespace Jallavik.Cms.Controls.Personalization
{
    /// <summary>
    /// Enumeration of Jallavik controls.
    /// </summary>
    internal enum EkControlType
    {
        Blog,

        Calendar,

        Collection,

        ContentBlock,

        FormBlock,

        ListSummary,

        ThreadedDiscussion,

        RssAggregator
    }
}

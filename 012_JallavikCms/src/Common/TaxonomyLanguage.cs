namespace Jallavik.Cms.Common
{
    /// <summary>
    /// The language a taxonomy path is looked up in, as 009's community groups pass it to
    /// EkContent.GetTaxonomyIdByPath: Current, the request's own, asks for no other (0).
    /// </summary>
    public enum TaxonomyLanguage
    {
        Current = 0
    }
}

namespace Jallavik.Cms.Commerce.Data
{
    /// <summary>
    /// The basket kinds that the default_basket flag of a stored basket marks (the basket
    /// procedures take -1 for every kind).
    /// </summary>
    internal enum CatalogMarker
    {
        Saved = 0,
        Default = 1
    }
}

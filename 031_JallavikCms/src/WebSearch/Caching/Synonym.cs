namespace Jallavik.Cms.WebSearch.Caching
{
    /// <summary>
    /// Handles the caching of a synonym.
    /// </summary>
    internal class Synonym
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Synonym"/> class.
        /// </summary>
        public Synonym()
        {
        }
    }
}

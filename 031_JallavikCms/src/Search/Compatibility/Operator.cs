namespace Jallavik.Cms.Search.Compatibility
{
    public abstract class Operator : Term
    {
        /// <summary>
        /// Get or set the left Term
        /// </summary>
        public Term Left { get; set; }

        /// <summary>
        /// Gets or set the right Term
        /// </summary>
        public Term Right { get; set; }
    }
}

namespace Jallavik.Cms.Search.Solr
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// A chain of responsibility implementation for transforming metadata properties into SOLR properties
    /// in preparation for building a SOLR query.
    /// </summary>
    internal abstract class SolrPropertyHandler
    {
        #region Public Properties

        /// <summary>
        /// Gets the successor of this handler.
        /// </summary>
        /// <value>The successor of this handler, and <code>null</code> if this object does not have a successor.</value>
        public SolrPropertyHandler Successor
        {
            get;

            private set;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Sets the successor to this handler.
        /// </summary>
        /// <param name="handler">A handler.</param>
        public void SetSuccessor(SolrPropertyHandler handler)
        {
            this.Successor = handler;
        }

        /// <summary>
        /// Passes the query expression tree into this handler for processing, and fail over to the next successor
        /// if this handler cannot process the tree.
        /// </summary>
        /// <param name="property">A property of the query expression tree.</param>
        /// <returns>The transformed query expression tree.</returns>
        public virtual PropertyExpression Handle(PropertyExpression property)
        {
            return this.Successor == null ? property : this.Successor.Handle(property);
        }

        #endregion
    }
}

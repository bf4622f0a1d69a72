namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    using Jallavik.Cms.Framework.UI.Tree;
    using Jallavik.Cms.Organization;

    /// <summary>
    /// Places taxonomy data into a tree node hierarchy.
    /// </summary>
    public class TaxonomyTreeDataProcessor : TreeBaseDataProcessor<TaxonomyTreeNode>
    {
        /// <summary>
        /// Default constructor, initialize member properties.
        /// </summary>
        public TaxonomyTreeDataProcessor() { }

        /// <summary>
        /// Property reference to the next data processor in the chain.
        /// </summary>
        public override ITreeDataProcessor InnerProcessor { get; set; }

        /// <summary>
        /// Convert data into a tree node hierarchy.
        /// </summary>
        /// <param name="data">The data to process.</param>
        /// <param name="context">The rendering context for the tree, in case certain data is needed.</param>
        /// <param name="flatData">The data in flat form, so the data does not need to be flattened again.</param>
        /// <returns>A tree node object with associated node hierarchy.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2", Justification = "IList is used instead of a specific type on purpose")]
        public override TreeNodeCollection Process(TreeNodeCollection data, TreeDataContext context, object flatData = null)
        {
            // Pre Process
            TreeNodeCollection nodes = PreProcessData(data, context, flatData as IList<TaxonomyTreeNode>);

            // Part of the Lazy Pattern chain, Then handle Inner Processor (aka. Call the next Processor in the chain)
            if (InnerProcessor != null)
            {
                // The inner processor gets the original flatData object, not the typed list, so it
                // can cast it to its own node type.
                nodes = InnerProcessor.Process(nodes, context, flatData);
            }

            // Post Process
            return PostProcessData(nodes, context, flatData as IList<TaxonomyTreeNode>);
        }
        
        #region Helpers
        
        /// <summary>
        /// Covert data into a tree node hierarchy, before any inner data processors
        /// </summary>
        /// <param name="data">The data to convert.</param>
        /// <param name="context">The rendering context for the tree, in case certain data is needed.</param>
        /// <param name="flatList">The data in flat form, so the data does not need to be flattened again.</param>
        /// <returns>A tree node object with associated node hierarchy.</returns>
        protected override TreeNodeCollection PreProcessData(TreeNodeCollection data, TreeDataContext context, IList<TaxonomyTreeNode> flatList = null)
        {
            // Both hooks only forward to the base class; they exist as override points for the
            // taxonomy node type.
            return base.PreProcessData(data, context, flatList);
        }

        /// <summary>
        /// Covert the data into a tree node hierarchy, after any inner data processors
        /// </summary>
        /// <param name="data">The data to convert.</param>
        /// <param name="context">The rendering context for the tree, in case certain data is needed.</param>
        /// <param name="flatList">The data in flat form, so the data does not need to be flattened again.</param>
        /// <returns>A tree node object with associated node hierarchy.</returns>
        protected override TreeNodeCollection PostProcessData(TreeNodeCollection data, TreeDataContext context, IList<TaxonomyTreeNode> flatList = null)
        {
            return base.PostProcessData(data, context, flatList);
        }
        #endregion
    }
}

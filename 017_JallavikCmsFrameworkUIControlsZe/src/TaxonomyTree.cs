namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Web.UI;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using Jallavik.Cms.Framework.UI.Tree;
    using Cms = Jallavik.Cms;

    /// <summary>
    /// Taxonomy tree; sort order, taxonomy type and item visibility are passed to the data source
    /// on each load.
    /// </summary>
    [
        ToolboxBitmap( typeof( TextField ), "Resources.Jallavik.bmp" ),
        ToolboxData( "<{0}:TaxonomyTree runat=\"server\"></{0}:TaxonomyTree>" ),
        ToolboxItem( true ),
        ParseChildren( typeof( TaxonomyTreeItem ) )
    ]
    public class TaxonomyTree : TreeBase<TaxonomyTreeNode>
    {
        /// <summary>
        /// Created lazily by TaxonomyManager on first use.
        /// </summary>
        private TaxonomyTreeDataSource _taxonomyManager;

        /// <summary>
        /// Gets or sets the Taxonomy display preference for the tree
        /// </summary>
        public bool ShowTaxonomyItems { get; set; }

        /// <summary>
        /// Gets or sets the count display preference for the tree
        /// </summary>
        public bool ShowItemCounts { get; set; }

        /// <summary>
        /// Gets or sets the Taxonomy Type for the tree
        /// </summary>
        public EkEnumeration.TaxonomyType TaxonomyType { get; set; }


        #region Hide PageSize property
        /// <summary>
        /// Gets or sets the page size. Not used by TaxonomyTree
        /// </summary>
        [
            Browsable( false ),
            EditorBrowsable( EditorBrowsableState.Never )
        ]
        public override int PageSize { get; set; }
        #endregion

        /// <summary>
        /// Default sort is ascending by title for both taxonomies and their items, with the Content
        /// taxonomy type.
        /// </summary>
        public TaxonomyTree()
            : base()
        {
            this.DefaultProcessor = new TaxonomyTreeDataProcessor();
     
            this.TaxonomyType = EkEnumeration.TaxonomyType.Content;
            this.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            this.TaxonomyOrderByField = Cms.Organization.TaxonomyProperty.Title;
            this.TaxonomyItemOrderByField = Jallavik.Cms.Organization.TaxonomyItemProperty.Title;
        }


        /// <summary>
        /// Get the Path of the Template for this control
        /// </summary>
        protected override string DefaultTemplatePath
        {
            get
            {
                // Unknown template modes fall back to the base template path.
                switch ( DefaultTemplate )
                {
                    case TreeDefaultTemplate.ClientRender:
                        return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/TaxonomyTree/ClientRender/TaxonomyTreeTemplate.ascx";
                    case TreeDefaultTemplate.ServerRender:
                        return ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/TaxonomyTree/ServerRender/TaxonomyTreeTemplate.ascx";
                }

                return base.DefaultTemplatePath;
            }
        }
        /// <summary>
        /// Override to check parsing of our child controls to ensure that we are 
        /// dealing with a valid type
        /// </summary>
        protected override void AddParsedSubObject( object obj )
        {
            // Only TaxonomyTreeItem children are kept; literal whitespace is ignored and anything
            // else throws during parsing.
            if ( obj is TaxonomyTreeItem )
            {
                Controls.Add( (Control)obj );
            }
            else if ( !( obj is LiteralControl ) )
            {
                throw new System.ArgumentException( "Item type must be TaxonomyTreeItem" );
            }
        }
        /// <summary>
        /// Returns true because we need to refresh the tree if the model needs
        /// be update to arbitrary postbacked data
        /// </summary>
        protected override bool RefreshPostedDataSupported
        {
            // Lets the base rebuild the tree from posted data.
            get { return true; }
        }

        /// <summary>
        /// Get the data for display in the field
        /// </summary>
        /// <param name="treeCriteria"></param>
        [Browsable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        public override TreeNodeCollection GetData( Jallavik.Cms.Common.TreeCriteria treeCriteria )
        {
            // The admin mode must be copied before GetTree runs.
            this.TaxonomyManager.UseInternalAdmin = this.UseInternalAdmin;
            // Both overloads pass the same item, type and ordering settings so both load paths
            // sort and filter alike.
            Cms.TaxonomyData taxonomyData = this.TaxonomyManager.GetTree( treeCriteria, this.ShowTaxonomyItems, this.TaxonomyType, this.OrderByDirection, this.TaxonomyOrderByField, this.TaxonomyItemOrderByField );

            TaxonomyDataVisitor visitor = new TaxonomyDataVisitor();

            // Visitor flags must be set before Accept, since they shape the nodes produced during
            // the walk.
            visitor.ShowItemCounts = this.ShowItemCounts;
            visitor.ShowTaxonomyItems = this.ShowTaxonomyItems;

            this.InitializeDataVisitor( visitor, treeCriteria );

            taxonomyData.Accept( visitor );

            return visitor.Items;
        }

        /// <summary>
        /// Get the data for display in the field
        /// </summary>
        /// <param name="rootId"></param>
        /// <param name="countTable"></param>
        protected override TreeNodeCollection GetData( string rootId, Dictionary<string, int> countTable )
        {
            this.TaxonomyManager.UseInternalAdmin = this.UseInternalAdmin;
            Cms.TaxonomyData taxonomyData = this.TaxonomyManager.GetTree( rootId, countTable, this.ShowTaxonomyItems, this.TaxonomyType, this.OrderByDirection, this.TaxonomyOrderByField, this.TaxonomyItemOrderByField );

            TaxonomyDataVisitor visitor = new TaxonomyDataVisitor();

            visitor.ShowItemCounts = this.ShowItemCounts;
            visitor.ShowTaxonomyItems = this.ShowTaxonomyItems;

            // Null criteria here, because this path has only a root ID and a count table.
            this.InitializeDataVisitor( visitor, null );

            taxonomyData.Accept( visitor );

            return visitor.Items;
        }
        /// <summary>
        /// These sort settings are read on every GetData call, so changes apply at the next load.
        /// </summary>
        public EkEnumeration.OrderByDirection OrderByDirection { get; set; }
        public Jallavik.Cms.Organization.TaxonomyProperty TaxonomyOrderByField { get; set; }
        public Jallavik.Cms.Organization.TaxonomyItemProperty TaxonomyItemOrderByField { get; set; }
        
        internal TaxonomyTreeDataSource TaxonomyManager
        {
            get
            {
                // Created on first access and reused for this control instance.
                return this._taxonomyManager ?? ( this._taxonomyManager = new TaxonomyTreeDataSource() );
            }

            set
            {
                this._taxonomyManager = value;
            }
        }
    }
}

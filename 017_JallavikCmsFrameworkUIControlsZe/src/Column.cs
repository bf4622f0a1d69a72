namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    #region Namespaces

    using System.ComponentModel;
    using System.Web.UI;

    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

    #endregion Namespaces

    /// <summary>
    /// The control layout column.
    /// </summary>
    public class Column : INamingContainer
    {
        #region Properties

        /// <summary>
        /// Gets or sets the Span.
        /// </summary>
        /// <value>The span.</value>
        public int Span { get; set; }

        /// <summary>
        /// Gets or sets the Push.
        /// </summary>
        /// <value>The push.</value>
        public int Push { get; set; }

        /// <summary>
        /// Gets or sets the Pull.
        /// </summary>
        /// <value>The pull.</value>
        public int Pull { get; set; }

        /// <summary>
        /// Gets or sets the Append.
        /// </summary>
        /// <value>The append.</value>
        public int Append { get; set; }

        /// <summary>
        /// Gets or sets the Prepend.
        /// </summary>
        /// <value>The prepend.</value>
        public int Prepend { get; set; }

        /// <summary>
        /// Gets or sets the value indicating whether the column has a border.
        /// </summary>
        /// <value><c>true</c> if column border; otherwise, <c>false</c>.</value>
        public bool ColumnBorder { get; set; }

        /// <summary>
        /// Gets or sets the additional CSS classes.
        /// </summary>
        public string CssClass { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is last.
        /// </summary>
        /// <value><c>true</c> if this instance is last; otherwise, <c>false</c>.</value>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public bool IsLast { get; set; }

        /// <summary>
        /// Gets or sets the column content template.
        /// </summary>
        /// <value>
        /// The tabs content template.
        /// </value>
        [Browsable(false)]
        [DefaultValue(typeof(ITemplate), "")]
        [Description("Column control template")]
        [TemplateContainer(typeof(Column))]
        [TemplateInstance(TemplateInstance.Single)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ITemplate ContentTemplate { get; set; }

        #endregion
    }
}

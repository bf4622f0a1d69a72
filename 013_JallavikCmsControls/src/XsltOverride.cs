using System.ComponentModel.Design;

namespace Jallavik.Cms.Controls {
    /// <summary>
    /// Utility enumerator for specifying the xslt style to render on the browser.
    /// <seealso cref="ekExplorerSortByCols"/>
    /// </summary>
    public enum XsltOverride {
        /// <summary>
        /// Implies that the control should use the control's XMLDisplayStyle property or configuration item to determine the xsl file to use.
        /// </summary>
        Default,
        /// <summary>
        /// Implies that the control should use the xslt/ekcontentdetails.xsl file to render the selected content.
        /// </summary>
        One,
        /// <summary>
        /// Implies that the control should use the xslt/ektechinfo.xsl file to render the selected content.
        /// </summary>
        Two,
        /// <summary>
        /// Implies that the control should use the xslt/ekreferences.xsl file to render the selected content.
        /// </summary>
        Three
    }
}

#region Namespaces


#endregion

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// The autocomplete data.
    /// </summary>
    public class AutocompleteData
    {
        #region Properties

        /// <summary>
        /// Gets or sets the Label.
        /// </summary>
        /// <value>The label.</value>
        public string Label { get; set; }

        /// <summary>
        /// Gets or sets the Value.
        /// </summary>
        /// <value>The value.</value>
        public string Value { get; set; }

        #endregion
    }
}

namespace Jallavik.Cms.Framework.UI.Controls
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Represents a search property
    /// </summary>
    [Serializable]
    public class SearchProperty
    {
        /// <summary>
        /// The xml node name of the property.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The xml node display name.
        /// </summary>
        public string DisplayName { get; set; }
    }

    /// <summary>
    /// Represents a sortable search property
    /// </summary>
    [Serializable]
    public abstract class SortableSearchProperty : SearchProperty
    {
        /// <summary>
        /// The direction in which search results are sorted by this property.
        /// </summary>
        /// <value>Get or set the sort direction.</value>
        public virtual SortablePropertyDirection Direction { get; set; }
    }

    /// <summary>
    /// Represents a search property which contains binary (boolean) values.
    /// </summary>
    [Serializable]
    public class BooleanSearchProperty : SortableSearchProperty
    {
    }

    /// <summary>
    /// Represents a search property which contains date values.
    /// </summary>
    [Serializable]
    public class DateSearchProperty : SortableSearchProperty
    {
    }

    /// <summary>
    /// Represents a search property which contains decimal values.
    /// </summary>
    [Serializable]
    public class DecimalSearchProperty : SortableSearchProperty
    {
    }

    /// <summary>
    /// Represents a search property which contains integer values.
    /// </summary>
    [Serializable]
    public class IntegerSearchProperty : SortableSearchProperty
    {
    }

    /// <summary>
    /// Represents a search property which can have a retrieved rank score based on the user query.
    /// </summary>
    [Serializable]
    public class RankSearchProperty : SortableSearchProperty
    {
        /// <summary>
        /// Specifies the ID of a rank which Jallavik Search should calculate and return with results.  The rank ID corresponds to CMS page builder which includes a search rank editor.
        /// </summary>
        /// <value>Get or set the ID of a rank which Jallavik Search should calculate and return with results.  The rank ID corresponds to CMS page builder which includes a search rank editor..</value>
        public string RankId { get; set; }

        /// <summary>
        /// Always sorts search results by rank in descending order regardless of setting (rank only considers ties beyond the first sort).
        /// </summary>
        /// <value>set or retrieve the direction to sort search results (always returns descending).</value>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public override SortablePropertyDirection Direction
        {
            // Rank is always sorted descending; any configured direction is ignored.
            get
            {
                return SortablePropertyDirection.Descending;
            }

            // Setting is ignored so markup or deserialized state that sets Direction does not
            // fail.
            set
            {
                // No-op.
            }
        }
    }
}

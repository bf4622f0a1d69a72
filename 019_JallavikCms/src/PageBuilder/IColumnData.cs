namespace Jallavik.Cms.PageBuilder
{
    using Jallavik.Cms.Common;
    using System;

    /// <summary>
    /// Layout settings for one column of a page; width is read in the unit set by unit.
    /// </summary>
    public interface IColumnData
    {
        /// <summary>
        /// GUID of the Column
        /// </summary>
        Guid Guid { get; set; }

        /// <summary>
        /// ID of the Column
        /// </summary>
        long columnID { get; set; }

        /// <summary>
        /// The width of the column. Depends on the unit.
        /// </summary>
        int width { get; set; }

        /// <summary>
        /// The unit of measurement.
        /// </summary>
        Units unit { get; set; }

        /// <summary>
        /// Custom CSS for the Column
        /// </summary>
        string CssClass { get; set; }

        /// <summary>
        /// ID of the Theme that the column is created from.
        /// </summary>
        string CssFramework { get; set; }
    }
}

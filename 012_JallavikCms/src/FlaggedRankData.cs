namespace Jallavik.Cms
{
    using System;

    /// <summary>
    /// How often one flag option was left on an object: a row of the object's flag ranking.
    /// </summary>
    [Serializable]
    public class FlaggedRankData
    {
        /// <summary>The flag option (flag_item_tbl row).</summary>
        public long FlagItemId { get; set; }

        /// <summary>The option's name.</summary>
        public string FlagItemName { get; set; }

        /// <summary>How many flag entries on the object chose this option.</summary>
        public int Count { get; set; }
    }
}

namespace Jallavik.Cms.Marketing
{
    using System;

    using Jallavik.Cms.Common;
    using Workarea.Framework.Attributes;

    /// <summary>
    /// Campaign Type
    /// </summary>
    [Serializable]
    [WorkareaLocalization("campaigntype")]
    [WorkareaQuery(typeof(CampaignTypeProperty))]
    public class CampaignTypeData : ICmsDataObject
    {
        /// <summary>
        /// Initializes a new instance of the CampaignTypeData class.
        /// </summary>
        /// <param name="name">The name of this Campaign Type.</param>
        public CampaignTypeData(string name)
        {
            // This is the only constructor, so every instance is created with a name, which may be
            // null. Id stays 0 until it is assigned.
            this.Name = name;
        }

        /// <summary>
        /// Gets or sets the Campaign Type id.
        /// </summary>
        [Workarea("generic id", true, false, false, true)]
        public long Id { get; set; }
        
        /// <summary>
        /// Gets or sets the Campaign Type name.
        /// </summary>
        [Workarea("lbl name")]
        public string Name { get; set; }
    }
}

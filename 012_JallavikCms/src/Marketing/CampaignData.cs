namespace Jallavik.Cms.Marketing
{
    using System;
	
    using Jallavik.Cms.Common;
	using Workarea.Framework.Attributes;

	/// <summary>
	/// Campaign
	/// </summary>
    [Serializable]
    [WorkareaLocalization("campaign")]
    [WorkareaQuery(typeof(CampaignProperty))]
    public class CampaignData : ICmsDataObject
    {
        /// <summary>
        /// Initializes a new instance of the CampaignData class.
        /// </summary>
        public CampaignData()
        {
            // By default the date range is open at both ends, from DateTime.MinValue to
            // DateTime.MaxValue, so an unset campaign has no start or end limit. Cost,
            // AudienceSize and CostModel start at their zero values.
            this.StartDate = DateTime.MinValue;
            this.EndDate = DateTime.MaxValue;
        }

        /// <summary>
        /// Initializes a new instance of the CampaignData class.
        /// </summary>
        /// <param name="name">The name of this Campaign.</param>
        public CampaignData(string name)
        {
            // The name is stored as given, including null or empty. The dates get the same open
            // range as in the parameterless constructor.
            this.Name = name;
            this.StartDate = DateTime.MinValue;
            this.EndDate = DateTime.MaxValue;
        }

        /// <summary>
        /// Gets or sets the Campaign id.
        /// </summary>
        [Workarea("generic id", true, false, false, true)]
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets the Campaign name.
        /// </summary>
        [Workarea("lbl name")]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the Campaign code.
        /// </summary>
        [Workarea("lbl campaign code", false, true, true, true)]
        public string Code { get; set; }

        /// <summary>
        /// Gets or sets the Campaign startdate.
        /// </summary>
        [Workarea("lbl campaign startdate", false, true, true, true)]
        public DateTime StartDate { get; set; }
        
        /// <summary>
        /// Gets or sets the Campaign enddate.
        /// </summary>
        [Workarea("lbl campaign enddate", false, true, true, true)]
        public DateTime EndDate { get; set; }

        /// <summary>
        /// Gets or sets the Campaign typeid.
        /// </summary>
        [Workarea("lbl campaign type", false, true, true, true)]
        public long TypeId { get; set; }

        /// <summary>
        /// Gets or sets the Campaign type name.
        /// </summary>
        [Workarea("lbl campaign typename", true, false, false, false)]
        public string TypeName { get; set; }

        /// <summary>
        /// Gets or sets the Campaign program id.
        /// </summary>
        [Workarea("lbl campaign program id", false, true, true, true)]
        public long ProgramId { get; set; }

        /// <summary>
        /// Gets or sets the Campaign size.
        /// </summary>
        [Workarea("lbl campaign audience size", false, true, true, true)]
        public int AudienceSize { get; set; }

        /// <summary>
        /// Gets or sets the Campaign cost.
        /// </summary>
        [Workarea("lbl campaign cost", false, true, true, true)]
        public decimal Cost { get; set; }

        /// <summary>
        /// Gets or sets the Campaign cost model.
        /// </summary>
        [Workarea("lbl campaign cost model", false, true, true, true)]
        public CampaignCostModel CostModel { get; set; }
    }
}
